Imports System.IO
Imports System.Threading
Imports Xunit

''' <summary>
''' The WS-FI jobs: PrFI.FI_TFD as a caller creates it, at the address of its setting, which is the
''' stand-in PAC service's.
''' </summary>
<Collection("Pac")>
Public Class FI_TFDTests

    ''' <summary>
    ''' u and p are the account the Pac fixture creates with 100 credits. Emisor is the issuer RFC
    ''' passed to cancellations and to lookups by issuer.
    ''' </summary>
    Private Const Emisor As String = "EKU9003173C9", u As String = Pac.Usuario, p As String = Pac.Password
    ''' <summary>
    ''' Each test gets its own client built from its setting. Changing Url in one test affects only
    ''' that instance.
    ''' </summary>
    Private ReadOnly cliente As New PrFI.FI_TFD()
    ''' <summary>
    ''' The data file is read from the shared data folder without copying, because these tests only
    ''' send its text and never write files there.
    ''' </summary>
    Private ReadOnly cfdi As String = File.ReadAllText(Path.Combine(Pac.Carpeta, "data", "cfdi.xml"))

    ''' <summary>
    ''' Stamps in test mode and returns element 3. The TimbrarCFDIPrueba test shows this element
    ''' equals the UUID inside the XML in element 2.
    ''' </summary>
    Private Function Timbrado() As String
        Return cliente.TimbrarCFDIPrueba(u, p, cfdi)(3)
    End Function

    ''' <summary>
    ''' Joins the certificate and key from a fresh data copy into a PEM PKCS12 file. Stripping the
    ''' BEGIN and END lines leaves only the base64 body, which is sent as the pfx with the key's
    ''' password.
    ''' </summary>
    Private Function Cancelar(ByVal uuid As String) As String()
        Dim d = Pac.Datos()
        CryptoSysPKI.Pfx.MakeFile(Path.Combine(d, "p.pem"), Path.Combine(d, "prueba.cer"), Path.Combine(d, "prueba.key"), "12345678a", "", CryptoSysPKI.Pfx.Options.FormatPem)
        Dim pkcs12 = File.ReadAllText(Path.Combine(d, "p.pem")).Replace("-----BEGIN PKCS12-----", "").Replace("-----END PKCS12-----", "")
        Return cliente.CancelarCFDI(u, p, Emisor, {uuid}, pkcs12, "12345678a")
    End Function

    <Fact>
    Public Sub TimbrarCFDIPrueba()
        Dim r = cliente.TimbrarCFDIPrueba(u, p, cfdi)
        ' Element 0 is "0" on success, as in every other reply checked here.
        Assert.Equal("0", r(0))
        Assert.Equal(r(3), Pac.Uuid(r(2)))
    End Sub

    <Fact>
    Public Sub TimbrarCFD()
        ' A new GUID gives each run a distinct reference. ConsultarTimbrePorReferencia and
        ' GeneraCBB depend on this to find their own stamp.
        Dim r = cliente.TimbrarCFD(u, p, cfdi, "ref-" & Guid.NewGuid().ToString())
        Assert.Equal("0", r(0))
        Assert.Equal(r(3), Pac.Uuid(r(2)))
    End Sub

    <Fact>
    Public Sub CancelarCFDI()
        Dim uuid = Timbrado()
        Dim r = Cancelar(uuid)
        Assert.Equal("0", r(0))
        Assert.Contains("UUID=""" & uuid & """ EstatusUUID=""201""", r(2))
        ' Element 3 joins UUID, status code and message with pipes.
        Assert.Equal(uuid & "|201|Solicitud de cancelación exitosa", r(3))
    End Sub

    <Fact>
    Public Sub ConfirmarRecepcion()
        Dim uuid = Timbrado()
        ' Confirming receipt moves element 3 of the status reply from "No recibido", seen for a
        ' fresh stamp, to "Recibido".
        Assert.Equal("0", cliente.ConfirmarRecepcion(u, p, uuid)(0))
        Assert.Equal("Recibido", cliente.ConsultarEstadoComprobante(u, p, uuid)(3))
    End Sub

    <Fact>
    Public Sub ObtenerXML()
        Dim uuid = Timbrado()
        Assert.Equal(uuid, Pac.Uuid(cliente.ObtenerXML(u, p, uuid, Emisor)(2)))
    End Sub

    <Fact>
    Public Sub ObtenerAcuseEnvio()
        Dim uuid = Timbrado()
        Assert.Contains("UUID=""" & uuid & """ RfcEmisor=""" & Emisor & """", cliente.ObtenerAcuseEnvio(u, p, uuid, Emisor)(2))
    End Sub

    <Fact>
    Public Sub ObtenerAcuseCancelacion()
        Dim uuid = Timbrado()
        Cancelar(uuid)
        Assert.Contains("UUID=""" & uuid & """ EstatusUUID=""201""", cliente.ObtenerAcuseCancelacion(u, p, uuid, Emisor)(2))
    End Sub

    <Fact>
    Public Sub CambiarPassword()
        ' A separate account with no credits is used, so the demo account's password stays the
        ' same. After the change the old password raises a SoapException, and the new one reports
        ' 0 credits.
        Assert.Equal("0", cliente.CambiarPassword("cambio", "vieja", "nueva")(0))
        Assert.Throws(Of Web.Services.Protocols.SoapException)(Function() cliente.ConsultarCreditos("cambio", "vieja"))
        Assert.Equal("0", cliente.ConsultarCreditos("cambio", "nueva")(2))
    End Sub

    <Fact>
    Public Sub ConsultarComplementoTimbre()
        Dim uuid = Timbrado()
        Dim timbre = cliente.ConsultarComplementoTimbre(u, p, uuid)(2)
        Assert.StartsWith("<tfd:TimbreFiscalDigital", timbre)
        Assert.Contains("UUID=""" & uuid & """", timbre)
    End Sub

    <Fact>
    Public Sub ConsultarTimbrePorReferencia()
        Dim referencia = "ref-" & Guid.NewGuid().ToString()
        Dim uuid = cliente.TimbrarCFD(u, p, cfdi, referencia)(3)
        Assert.Equal(uuid, cliente.ConsultarTimbrePorReferencia(u, p, Emisor, referencia)(3))
    End Sub

    <Fact>
    Public Sub ConsultarEstadoComprobante()
        Dim uuid = Timbrado()
        Assert.Equal({"0", "", "Vigente", "No recibido"}, cliente.ConsultarEstadoComprobante(u, p, uuid))
        Cancelar(uuid)
        Assert.Equal("Cancelado", cliente.ConsultarEstadoComprobante(u, p, uuid)(2))
    End Sub

    <Fact>
    Public Sub ConsultarCreditos()
        ' One test-mode stamp plus one TimbrarCFD lower the count by one in total, so only
        ' TimbrarCFD is charged.
        Dim antes = CInt(cliente.ConsultarCreditos(u, p)(2))
        Timbrado()
        cliente.TimbrarCFD(u, p, cfdi, "ref-" & Guid.NewGuid().ToString())
        Assert.Equal(antes - 1, CInt(cliente.ConsultarCreditos(u, p)(2)))
    End Sub

    <Fact>
    Public Sub GeneraCBB()
        Dim referencia = "ref-" & Guid.NewGuid().ToString()
        Dim uuid = cliente.TimbrarCFD(u, p, cfdi, referencia)(3)
        ' The fe parameter's value is not checked; only the parts before it are fixed by this
        ' stamp.
        Assert.Contains("?id=" & uuid & "&re=" & Emisor & "&rr=URE180429TM6&tt=1160.00&fe=", cliente.GeneraCBB(u, p, Emisor, referencia)(2))
    End Sub

    <Fact>
    Public Sub OperacionAsincronaYSuCancelacion()
        ' AutoResetEvent clears after each successful wait, so one event signals both completions
        ' in turn.
        Dim llegada As New AutoResetEvent(False)
        Dim evento As PrFI.ConsultarCreditosCompletedEventArgs = Nothing
        AddHandler cliente.ConsultarCreditosCompleted, Sub(s, e)
                                                           evento = e
                                                           llegada.Set()
                                                       End Sub
        cliente.ConsultarCreditosAsync(u, p, "estado")
        Assert.True(llegada.WaitOne(20000))
        Assert.Equal("estado", evento.UserState)
        Assert.False(evento.Cancelled)
        Assert.Equal("0", evento.Result(0))

        ' A listener that never answers keeps the call pending until CancelAsync.
        Dim mudo As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        ' Port 0 lets the OS choose a free port. The listener accepts connections but never
        ' replies, so the call cannot finish on its own.
        mudo.Start()
        cliente.Url = "http://localhost:" & CType(mudo.LocalEndpoint, Net.IPEndPoint).Port & "/WS-FI"
        Dim otro As New Object()
        cliente.ConsultarCreditosAsync(u, p, otro)
        ' Cancelling with the same state object targets that pending call. Completed then fires
        ' with Cancelled set and that exact object, checked by reference below.
        cliente.CancelAsync(otro)
        Assert.True(llegada.WaitOne(20000))
        ' The listener stays open until the event arrives, so the call ends by cancellation and
        ' not by a refused connection.
        mudo.Stop()
        Assert.Same(otro, evento.UserState)
        Assert.True(evento.Cancelled)
    End Sub

    <Fact>
    Public Sub UnaFallaSoapLlegaComoErrorAlEventoCompleted()
        Dim llegada As New AutoResetEvent(False)
        Dim evento As PrFI.TimbrarCFDIPruebaCompletedEventArgs = Nothing
        AddHandler cliente.TimbrarCFDIPruebaCompleted, Sub(s, e)
                                                           evento = e
                                                           llegada.Set()
                                                       End Sub
        cliente.TimbrarCFDIPruebaAsync(u, "otra", cfdi)
        Assert.True(llegada.WaitOne(20000))
        Assert.IsType(Of Web.Services.Protocols.SoapException)(evento.Error)
        ' When Error is set, reading Result throws a TargetInvocationException that wraps the
        ' fault, instead of returning a value.
        Assert.Throws(Of Reflection.TargetInvocationException)(Function() evento.Result)
    End Sub

    <Fact>
    Public Sub LasCredencialesPorOmisionSoloSiguenAUnaDireccionLocal()
        ' The setting's local address starts with default credentials on. Moving Url elsewhere
        ' turns them off, unless they were set explicitly, as the second client shows.
        Assert.Equal("http://localhost:8733/WS-FI", cliente.Url)
        Assert.True(cliente.UseDefaultCredentials)
        cliente.Url = "http://pac.invalid/WS-FI"
        Assert.False(cliente.UseDefaultCredentials)

        Dim explicito As New PrFI.FI_TFD() With {.UseDefaultCredentials = True}
        explicito.Url = "http://pac.invalid/WS-FI"
        Assert.True(explicito.UseDefaultCredentials)
    End Sub

End Class
