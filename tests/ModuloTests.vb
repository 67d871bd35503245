Imports System.IO
Imports Xunit

''' <summary>The rules of Modulo that every FI job rests on.</summary>
Public Class ModuloTests

    Private ReadOnly m As New Modulo.Modulo()
    ''' <summary>
    ''' These fields are passed ByRef, and inicializaVariables writes every one of them.
    ''' </summary>
    Private idSesion, accion, user, pwd, rutaCer, rutaKey, pwdKey, pwdPfx, rfc, fecha, uuid, rutaArchivo, token, cuenta, rutaOut, addenda, xml, receptor, total, motivo, sustitucion As String

    <Fact>
    Public Sub LaCadenaLlenaCadaCampoPorSuNombreSinDistinguirMayusculas()
        Dim cfdsdk, modoPruebas, guardaArchivo, usarFirmaSat, guardarLog As Boolean
        ' Starting ack, codigo and descripcion at "x" and espera at 5 shows that the call
        ' overwrites them: the three strings come back empty, and espera comes back as 30.
        Dim ack = "x", codigo = "x", descripcion = "x", uuids() As String = Nothing, espera = 5
        ' Keys match regardless of case. A value splits at the first "=" only, so pwd=a=b yields
        ' "a=b". "1" and "True" both give True, and "0" gives False. UuidArray splits on commas,
        ' and absent keys such as Rfc and Total come back empty.
        m.inicializaVariables("accion=CANCELAR|USER=demo|pwd=a=b|ModoPruebas=1|GuardarLog=True|GuardaArchivo=0|UuidArray=A,B|TiempoEspera=30|RutaArchivo=/tmp/f.xml",
            cfdsdk, idSesion, accion, user, pwd, rutaCer, rutaKey, pwdKey, pwdPfx, rfc, fecha, uuid, rutaArchivo, modoPruebas, ack, codigo, descripcion, uuids, token, cuenta,
            rutaOut, guardaArchivo, usarFirmaSat, guardarLog, addenda, xml, receptor, total, espera, motivo, sustitucion)
        Assert.Equal({"CANCELAR", "demo", "a=b", "/tmp/f.xml", "", ""}, {accion, user, pwd, rutaArchivo, rfc, total})
        Assert.Equal({True, True, False, False}, {modoPruebas, guardarLog, guardaArchivo, cfdsdk})
        Assert.Equal({"A", "B"}, uuids)
        Assert.Equal(30, espera)
        Assert.Equal("", ack & codigo & descripcion)
    End Sub

    <Fact>
    Public Sub SinArchivoDeAddendaSeGuardaElTimbradoYSeAvisa()
        Dim ruta = Path.GetTempFileName(), descripcion = ""
        ' The addenda path does not exist, so the stamped XML is saved unchanged and the missing
        ' path is reported in descripcion.
        m.GuardarCFDIConAddenda(ruta, ruta & ".falta", "<cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/4"" Total=""1"" />", descripcion)
        Assert.Equal("No se encontró el archivo de addenda " & ruta & ".falta", descripcion)
        Assert.Equal("<cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/4"" Total=""1"" />", File.ReadAllText(ruta))
    End Sub

End Class
