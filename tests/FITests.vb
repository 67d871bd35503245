Imports System.IO
Imports Xunit

''' <summary>
''' The FI jobs, run as a caller runs them: the example program as a child process, with
''' RutasPac.xml beside it pointing at the stand-in PAC service.
''' </summary>
<Collection("Pac")>
Public Class FITests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own copy of the data
    ''' folder. The jobs overwrite cfdi.xml and write acuse.xml in place, so a shared folder would
    ''' let one test's output become another test's input.
    ''' </summary>
    Private ReadOnly d As String = Pac.Datos()

    ''' <summary>
    ''' Holds the three fields that Ejecutar cuts out of the example program's standard output.
    ''' </summary>
    Private Class Resultado
        Public Ack, CodigoError, DescripcionError As String
    End Class

    ''' <summary>
    ''' Runs Ejemplo.exe under mono, passing the pipe-separated string as one quoted argument and
    ''' the optional method name after it, and splits the printed output into its three parts. The
    ''' output must hold the CodigoError marker before the DescripcionError marker. If either is
    ''' missing, IndexOf returns -1 and the Substring calls throw.
    ''' </summary>
    Private Shared Function Ejecutar(ByVal cadena As String, Optional ByVal metodo As String = "") As Resultado
        Dim inicio As New ProcessStartInfo("mono", """" & Path.Combine(Pac.Carpeta, "Ejemplo.exe") & """ """ & cadena & """ " & metodo) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        ' Makes Mono resolve file paths without regard to case or separator style, so paths the
        ' program builds in Windows form still open.
        inicio.EnvironmentVariables("MONO_IOMAP") = "all"
        Using proceso = Process.Start(inicio)
            ' The output is read to the end before WaitForExit, so a child that fills the pipe
            ' cannot block while the test waits for it.
            Dim salida = proceso.StandardOutput.ReadToEnd()
            proceso.WaitForExit()
            ' Both markers include the line feed before them. That is why the offsets below are
            ' the marker lengths: 14 for the line feed plus "CodigoError: ", and 19 for the line
            ' feed plus "DescripcionError: ".
            Dim codigo = salida.IndexOf(vbLf & "CodigoError: "), descripcion = salida.IndexOf(vbLf & "DescripcionError: ")
            ' Ack starts after the first five characters and runs up to that line feed; for
            ' example, if codigo is 40, Ack is characters 5 through 39. Ack is not trimmed, so
            ' tests trim it when they compare it whole.
            Return New Resultado With {.Ack = salida.Substring(5, codigo - 5),
                .CodigoError = salida.Substring(codigo + 14, descripcion - codigo - 14).Trim(), .DescripcionError = salida.Substring(descripcion + 19).Trim()}
        End Using
    End Function

    ''' <summary>
    ''' Builds a TIMBRAR request for the demo account against a file in this test's data copy. The
    ''' extra text is appended verbatim, so it must begin with "|".
    ''' </summary>
    Private Function Timbrar(ByVal archivo As String, ByVal modoPruebas As String, Optional ByVal extra As String = "") As Resultado
        Return Ejecutar("Accion=TIMBRAR|ModoPruebas=" & modoPruebas & "|User=demo|pwd=secreto|RutaArchivo=" & Path.Combine(d, archivo) & extra)
    End Function

    ''' <summary>
    ''' Builds the part of a cancellation request that all cancellations share. Callers either
    ''' prepend Accion and ModoPruebas or pass a method name instead. The key file name is a
    ''' parameter so that one test can point at a file that does not exist.
    ''' </summary>
    Private Function Cancelacion(ByVal uuid As String, ByVal llave As String) As String
        Return "User=demo|pwd=secreto|Rfc=EKU9003173C9|Uuid=" & uuid & "|RutaCer=" & Path.Combine(d, "prueba.cer") & "|RutaKey=" & Path.Combine(d, llave) &
            "|PwdKey=12345678a|RutaArchivo=" & Path.Combine(d, "acuse.xml")
    End Function

    ''' <summary>
    ''' Asks the service for the demo account's credits and reads element 2 of the reply. Tests
    ''' compare this count before and after stamping to tell a free test-mode stamp from a charged
    ''' one.
    ''' </summary>
    Private Shared Function Creditos() As Integer
        Return CInt(New PrFI.FI_TFD().ConsultarCreditos(Pac.Usuario, Pac.Password)(2))
    End Function

    <Fact>
    Public Sub TimbraEnPruebasYGuardaConAddenda()
        Dim antes = Creditos()
        Dim r = Timbrar("cfdi.xml", "1", "|RutaArchivoAddenda=" & Path.Combine(d, "addenda.xml"))
        ' Joining the two error fields checks that both are empty in a single assertion.
        Assert.Equal("", r.CodigoError & r.DescripcionError)
        Assert.Contains("<tfd:TimbreFiscalDigital", r.Ack)
        ' Stamping overwrites the input file. Matching the saved UUID against the one in Ack ties
        ' the file to this run.
        Dim guardado = File.ReadAllText(Path.Combine(d, "cfdi.xml"))
        Assert.Contains("UUID=""" & Pac.Uuid(r.Ack) & """", guardado)
        Assert.Contains("<cfdi:Addenda><Pedido Numero=""PO-1234""", guardado)
        Assert.Equal(antes, Creditos())
    End Sub

    <Fact>
    Public Sub TimbraEnProduccion()
        Dim antes = Creditos()
        Dim r = Timbrar("cfdi.xml", "0")
        Assert.Contains("<tfd:TimbreFiscalDigital", r.Ack)
        ' A production stamp costs exactly one credit, while test mode, checked above, costs none.
        Assert.Equal(antes - 1, Creditos())
    End Sub

    <Fact>
    Public Sub TimbraRetencionEnPruebas()
        Dim antes = Creditos()
        Dim r = Timbrar("retencion.xml", "1")
        Assert.Contains("<retenciones:Complemento><tfd:TimbreFiscalDigital", r.Ack)
        ' For retentions the saved file is the acknowledgement itself, without the line break the
        ' program adds when printing it.
        Assert.Equal(r.Ack.Trim(), File.ReadAllText(Path.Combine(d, "retencion.xml")))
        Assert.Equal(antes, Creditos())
    End Sub

    <Fact>
    Public Sub TimbraRetencionEnProduccion()
        Dim antes = Creditos()
        Dim r = Timbrar("retencion.xml", "0")
        Assert.Contains("<retenciones:Complemento><tfd:TimbreFiscalDigital", r.Ack)
        Assert.Equal(antes - 1, Creditos())
    End Sub

    <Fact>
    Public Sub CancelaConReceptorYTotalDelXmlTimbrado()
        ' The test stamps first so the service knows the UUID. The stamped cfdi.xml then supplies
        ' the receptor and total through RutaXMLCFDI.
        Dim uuid = Pac.Uuid(Timbrar("cfdi.xml", "1").Ack)
        Dim r = Ejecutar("Accion=CANCELAR|ModoPruebas=1|" & Cancelacion(uuid, "prueba.key") & "|RutaXMLCFDI=" & Path.Combine(d, "cfdi.xml") & "|MotivoCancelacion=02|GuardarLog=1")
        Dim acuse = File.ReadAllText(Path.Combine(d, "acuse.xml"))
        ' The acknowledgement is the acuse text, then CRLF, then the RespuestaPac block, so the
        ' file on disk must match its leading part exactly.
        Assert.StartsWith(acuse & vbCrLf & "<RespuestaPac>", r.Ack)
        Assert.Contains("UUID=""" & uuid & """ EstatusUUID=""201"" Motivo=""02""", acuse)
        Assert.Contains("<OperacionExitosa>True</OperacionExitosa>", r.Ack)
        Assert.True(File.Exists(Path.Combine(d, "prueba_pfx.pem")))
        ' The total taken from the stamped XML, 1160.00, is written to the program folder.
        ' GuardarLog=1 also puts the UUID in TelsaTo.log.
        Assert.Equal("1160.00", File.ReadAllText(Path.Combine(Pac.Carpeta, "log_FELCDFITotal.txt")))
        Assert.Contains("CFDI UUID=" & uuid, File.ReadAllText(Path.Combine(Pac.Carpeta, "TelsaTo.log")))
    End Sub

    <Fact>
    Public Sub CancelaALaManeraAnterior()
        Dim uuid = Pac.Uuid(Timbrar("cfdi.xml", "1").Ack)
        ' No Accion is given here; the second argument picks the older cancellation method, whose
        ' Ack is the whole acuse.
        Dim r = Ejecutar(Cancelacion(uuid, "prueba.key"), "cancelaCFDiAnt")
        Assert.Contains("UUID=""" & uuid & """ EstatusUUID=""201""", r.Ack)
        Assert.Equal(r.Ack.Trim(), File.ReadAllText(Path.Combine(d, "acuse.xml")))
    End Sub

    <Fact>
    Public Sub CancelaEnProduccionALaManeraAnterior()
        Dim uuid = Pac.Uuid(Timbrar("cfdi.xml", "0").Ack)
        Dim r = Ejecutar(Cancelacion(uuid, "prueba.key"), "cancelaCFDiProd")
        Assert.Contains("UUID=""" & uuid & """ EstatusUUID=""201""", r.Ack)
        Assert.Equal("", r.DescripcionError)
    End Sub

    <Fact>
    Public Sub UnCodigoDeErrorDelServicioLlegaACodigoError()
        ' A wrong password gives the service's own code 300 and message unchanged, with nothing in
        ' Ack.
        Dim r = Ejecutar("Accion=TIMBRAR|ModoPruebas=1|User=demo|pwd=otra|RutaArchivo=" & Path.Combine(d, "cfdi.xml"))
        Assert.Equal("300", r.CodigoError)
        Assert.Equal("Usuario o contraseña inválidos", r.DescripcionError)
        Assert.Equal("", r.Ack.Trim())
    End Sub

    <Fact>
    Public Sub UnaAccionDesconocidaNoHaceNada()
        Dim original = File.ReadAllText(Path.Combine(d, "cfdi.xml"))
        ' An action the program does not handle prints nothing and leaves the input file
        ' byte-for-byte the same.
        Dim r = Ejecutar("Accion=ENVIAR|ModoPruebas=1|User=demo|pwd=secreto|RutaArchivo=" & Path.Combine(d, "cfdi.xml"))
        Assert.Equal("", r.Ack.Trim() & r.CodigoError & r.DescripcionError)
        Assert.Equal(original, File.ReadAllText(Path.Combine(d, "cfdi.xml")))
    End Sub

    <Fact>
    Public Sub SinPfxNoSeCancela()
        ' The key file is absent, so the job stops while reading the pfx and writes no acuse.
        Dim r = Ejecutar("Accion=CANCELAR|ModoPruebas=1|" & Cancelacion(Guid.NewGuid().ToString(), "falta.key"))
        Assert.StartsWith("No se puede leer el archivo pfx", r.DescripcionError)
        Assert.False(File.Exists(Path.Combine(d, "acuse.xml")))
    End Sub

    <Fact>
    Public Sub UnUuidDesconocidoNoSeCancela()
        Dim uuid = Guid.NewGuid().ToString()
        Dim r = Ejecutar(Cancelacion(uuid, "prueba.key"), "cancelaCFDiAnt")
        ' The description ends with code, message and UUID joined by pipes, with a trailing pipe.
        Assert.EndsWith("|205|UUID no encontrado|" & uuid & "|", r.DescripcionError)
        Assert.Equal("", r.Ack.Trim())
    End Sub

    <Fact>
    Public Sub SinXmlTimbradoSeCancelaConReceptorYTotalDados()
        Dim uuid = Pac.Uuid(Timbrar("cfdi.xml", "1").Ack)
        ' The missing XML is reported, yet the cancellation still goes through using the
        ' RfcReceptor and Total given, with result 201.
        Dim r = Ejecutar("Accion=CANCELAR|ModoPruebas=1|" & Cancelacion(uuid, "prueba.key") & "|RutaXMLCFDI=" & Path.Combine(d, "falta.xml") & "|RfcReceptor=URE180429TM6|Total=1160.00")
        Assert.Equal("No se encontró el archivo " & Path.Combine(d, "falta.xml"), r.DescripcionError)
        Assert.Contains("<CodigoResultado>201</CodigoResultado>", r.Ack)
    End Sub

End Class
