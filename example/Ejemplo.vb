Imports TelsaTo

''' <summary>
''' Does a caller's part: builds FI from the parameter string given as the first argument, runs
''' AsignarAccion, or the public FI method named as the second argument (cancelaCFDiAnt,
''' cancelaCFDiProd), and prints what FI returned. FI reads RutasPac.xml from this program's
''' folder.
''' </summary>
Module Ejemplo

    Sub Main(ByVal args() As String)
        If args.Length = 0 Then
            Console.WriteLine("Uso: mono Ejemplo.exe ""Accion=TIMBRAR|ModoPruebas=1|User=...|RutaArchivo=..."" [metodo]")
            Environment.Exit(2)
        End If
        Dim cfdi As New FI(args(0))
        If args.Length > 1 Then
            CallByName(cfdi, args(1), CallType.Method)
        Else
            cfdi.AsignarAccion()
        End If
        Console.WriteLine("Ack: " & cfdi.Ack)
        Console.WriteLine("CodigoError: " & cfdi.CodigoError)
        Console.WriteLine("DescripcionError: " & cfdi.DescripcionError)
    End Sub

End Module
