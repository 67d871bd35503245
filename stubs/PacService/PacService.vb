' Stand-in for the PAC's SOAP services, which can't be had here: not the PAC, but a small working
' replacement that serves over HTTP on localhost only, for the example program and the tests. It
' keeps its accounts and the documents it stamps in memory while it runs.
'
' Addresses (RutasPac.xml and the setting TelsaTo_PrFI_FI_TFD point at them):
'   /WSCFDI33Pruebas, /WSCFDI33Prod        CFDI service: TimbrarCFDI, CancelarCFDI (a list of UUID
'                                          strings, or DetalleCFDICancelacion items), ObtenerAcuseCancelacion
'   /WSRetencionPruebas, /WSRetencionProd  retention service: TimbrarRetencionTest, TimbrarRetencion
'   /WS-FI                                 WS-FI: the 13 operations of PrFI.FI_TFD
' Stamping at a production address and WS-FI's TimbrarCFD spend one credit; the test ones don't.
' Each address keeps its own documents, as a PAC's test and production systems do. The answers
' are written in the SOAP namespace of the request.
'
' Codes: 300 wrong user or password (WS-FI answers a SOAP fault instead), 301 malformed XML,
' 302 not a document of that service, 303 no credits left, 304 a PKCS#12 that doesn't open with its
' password; per UUID: 201 cancelled, 202 already cancelled, 205 not found for that issuer (and
' receptor and total, where they are sent).
'
' WS-FI's string arrays: (0) the code, "0" on success; (1) the message; from (2) on the data:
'   TimbrarCFDIPrueba, TimbrarCFD, ConsultarTimbrePorReferencia: stamped XML, UUID
'   CancelarCFDI: acuse XML, then one "UUID|code|message" per UUID
'   ObtenerXML: stamped XML; ObtenerAcuseEnvio: receipt XML; ObtenerAcuseCancelacion: acuse XML
'   ConfirmarRecepcion: UUID; ConsultarComplementoTimbre: TimbreFiscalDigital XML
'   ConsultarEstadoComprobante: "Vigente" or "Cancelado", then "Recibido" or "No recibido"
'   ConsultarCreditos: credits left; GeneraCBB: the text the two-dimensional code would hold
'   CambiarPassword: nothing
'
' Usage: mono PacService.exe [--puerto 8733] usuario:password:creditos ...
Imports System.IO
Imports System.Net
Imports System.Threading
Imports <xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/">
Imports Org.BouncyCastle.Pkcs

Module Programa

    Sub Main(ByVal args() As String)
        Dim puerto = 8733
        Dim cuentas As New List(Of String)
        For i = 0 To args.Length - 1
            If args(i) = "--puerto" Then
                puerto = CInt(args(i + 1)) : i += 1
            Else
                cuentas.Add(args(i))
            End If
        Next
        Dim servicio As New Servicio(cuentas)
        servicio.Iniciar("http://localhost:" & puerto & "/")
        Console.WriteLine("PacService: http://localhost:" & puerto & "/ (" & cuentas.Count & " cuentas)")
        Thread.Sleep(Timeout.Infinite)
    End Sub

End Module

Public Class Servicio

    Private Class Cuenta
        Public Password As String
        Public Creditos As Integer
    End Class

    Private Class Documento
        Public Ambiente, Uuid, Emisor, Receptor, Total, Referencia, Xml, Timbre, Fecha, Sello, Acuse As String
        Public Cancelado, Recibido As Boolean
    End Class

    Private Class FallaSoap
        Inherits Exception
        Public Sub New(ByVal mensaje As String)
            MyBase.New(mensaje)
        End Sub
    End Class

    Private Const EspacioTimbre As String = "http://www.sat.gob.mx/TimbreFiscalDigital"
    Private ReadOnly cuentas As New Dictionary(Of String, Cuenta)
    Private ReadOnly documentos As New Dictionary(Of String, Documento)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly oyente As New HttpListener()

    ''' <summary>Each account is "usuario:password:creditos".</summary>
    Public Sub New(ByVal cuentas As IEnumerable(Of String))
        For Each c In cuentas
            Dim partes = c.Split(":"c)
            Me.cuentas(partes(0)) = New Cuenta With {.Password = partes(1), .Creditos = CInt(partes(2))}
        Next
    End Sub

    Public Sub Iniciar(ByVal prefijo As String)
        oyente.Prefixes.Add(prefijo)
        oyente.Start()
        Dim hilo As New Thread(AddressOf Atender) With {.IsBackground = True}
        hilo.Start()
    End Sub

    Public Sub Detener()
        oyente.Close()
    End Sub

    ' One request at a time, so the state needs no lock.
    Private Sub Atender()
        While oyente.IsListening
            Dim contexto As HttpListenerContext
            Try
                contexto = oyente.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            Try
                Responder(contexto)
            Catch ex As Exception
                Console.Error.WriteLine("PacService: " & ex.Message)
            Finally
                contexto.Response.Close()
            End Try
        End While
    End Sub

    Private Sub Responder(ByVal contexto As HttpListenerContext)
        Dim sobre As XElement
        Try
            Dim solicitud = XDocument.Load(contexto.Request.InputStream).Root.<soap:Body>.Elements().First()
            Dim ruta = contexto.Request.Url.AbsolutePath
            Dim resultado As XElement
            Select Case ruta
                Case "/WSCFDI33Pruebas", "/WSCFDI33Prod" : resultado = ServicioCFDI(solicitud, ruta)
                Case "/WSRetencionPruebas", "/WSRetencionProd" : resultado = ServicioRetencion(solicitud, ruta)
                Case "/WS-FI" : resultado = ServicioWSFI(solicitud, ruta)
                Case Else : Throw New FallaSoap("No hay servicio en " & ruta)
            End Select
            Dim ns = solicitud.Name.Namespace
            For Each e In resultado.DescendantsAndSelf()
                e.Name = ns + e.Name.LocalName
            Next
            resultado.Name = ns + (solicitud.Name.LocalName & "Result")
            sobre = <soap:Envelope><soap:Body><%= New XElement(ns + (solicitud.Name.LocalName & "Response"), resultado) %></soap:Body></soap:Envelope>
        Catch ex As Exception
            sobre = <soap:Envelope><soap:Body><soap:Fault><faultcode>soap:Client</faultcode><faultstring><%= ex.Message %></faultstring><detail/></soap:Fault></soap:Body></soap:Envelope>
            contexto.Response.StatusCode = 500
        End Try
        Dim cuerpo = Text.Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?>" & sobre.ToString(SaveOptions.DisableFormatting))
        contexto.Response.ContentType = "text/xml; charset=utf-8"
        contexto.Response.ContentLength64 = cuerpo.Length
        contexto.Response.OutputStream.Write(cuerpo, 0, cuerpo.Length)
    End Sub

    ' A request's parameter by name, in any case; Nothing when it wasn't sent.
    Private Shared Function P(ByVal solicitud As XElement, ByVal nombre As String) As String
        Dim e = solicitud.Elements().FirstOrDefault(Function(x) String.Equals(x.Name.LocalName, nombre, StringComparison.OrdinalIgnoreCase))
        Return If(e Is Nothing, Nothing, e.Value)
    End Function

    Private Function Autenticar(ByVal usuario As String, ByVal password As String) As Cuenta
        Dim cuenta As Cuenta = Nothing
        If usuario IsNot Nothing AndAlso cuentas.TryGetValue(usuario, cuenta) AndAlso cuenta.Password = password Then Return cuenta
        Return Nothing
    End Function

    Private Function ServicioCFDI(ByVal s As XElement, ByVal ruta As String) As XElement
        If Autenticar(P(s, "usuario"), P(s, "password")) Is Nothing Then
            Dim mensaje = "Usuario o contraseña inválidos"
            If s.Name.LocalName = "CancelarCFDI" Then Return RespuestaCancelacion(Cancelar(ruta, Nothing, s, mensaje))
            Return <r><CodigoRespuesta>300</CodigoRespuesta><MensajeError><%= mensaje %></MensajeError></r>
        End If
        Select Case s.Name.LocalName
            Case "TimbrarCFDI"
                Dim codigo = 0, mensaje = ""
                Dim doc = Timbrar(ruta, P(s, "usuario"), P(s, "cadenaXML"), P(s, "referencia"), "cfdi:Comprobante", ruta.EndsWith("Prod"), codigo, mensaje)
                Return <r><CodigoRespuesta><%= codigo %></CodigoRespuesta><MensajeError><%= mensaje %></MensajeError>
                           <%= If(doc Is Nothing, Nothing, <XMLResultado><%= doc.Xml %></XMLResultado>) %></r>
            Case "CancelarCFDI"
                Return RespuestaCancelacion(Cancelar(ruta, P(s, "rfcEmisor"), s, Nothing))
            Case "ObtenerAcuseCancelacion"
                Dim doc = Buscar(ruta, P(s, "uuid"))
                If doc Is Nothing OrElse doc.Acuse Is Nothing Then
                    Return <r><CodigoRespuesta>205</CodigoRespuesta><MensajeError>El UUID no tiene acuse de cancelación</MensajeError></r>
                End If
                Return <r><CodigoRespuesta>0</CodigoRespuesta><XMLResultado><%= doc.Acuse %></XMLResultado></r>
        End Select
        Throw New FallaSoap("Operación desconocida " & s.Name.LocalName)
    End Function

    Private Function ServicioRetencion(ByVal s As XElement, ByVal ruta As String) As XElement
        If s.Name.LocalName <> "TimbrarRetencionTest" AndAlso s.Name.LocalName <> "TimbrarRetencion" Then Throw New FallaSoap("Operación desconocida " & s.Name.LocalName)
        If Autenticar(P(s, "usuario"), P(s, "password")) Is Nothing Then
            Return <r><CodigoRespuesta>300</CodigoRespuesta><MensajeError>Usuario o contraseña inválidos</MensajeError></r>
        End If
        Dim codigo = 0, mensaje = ""
        Dim doc = Timbrar(ruta, P(s, "usuario"), P(s, "cadenaXML"), P(s, "referencia"), "retenciones:Retenciones", ruta.EndsWith("Prod"), codigo, mensaje)
        If doc Is Nothing Then Return <r><CodigoRespuesta><%= codigo %></CodigoRespuesta><MensajeError><%= mensaje %></MensajeError></r>
        Return <r><XMLResultado><%= doc.Xml %></XMLResultado></r>
    End Function

    Private Function ServicioWSFI(ByVal s As XElement, ByVal ruta As String) As XElement
        Dim usuario = P(s, "usuario")
        Dim cuenta = Autenticar(usuario, If(P(s, "password"), P(s, "passwordActual")))
        If cuenta Is Nothing Then Throw New FallaSoap("Usuario o contraseña inválidos")
        Dim codigo = 0, mensaje = ""
        Dim doc As Documento
        Select Case s.Name.LocalName
            Case "TimbrarCFDIPrueba", "TimbrarCFD"
                doc = Timbrar(ruta, usuario, P(s, "cadenaXML"), P(s, "referencia"), "cfdi:Comprobante", s.Name.LocalName = "TimbrarCFD", codigo, mensaje)
                If doc Is Nothing Then Return Arreglo(codigo.ToString(), mensaje)
                Return Arreglo("0", "Comprobante timbrado", doc.Xml, doc.Uuid)
            Case "CancelarCFDI"
                Dim r = Cancelar(ruta, P(s, "RFCEmisor"), s, Nothing)
                Return Arreglo(New String() {If(r.Exitosa, "0", r.Codigo), r.Mensaje, r.Acuse}.Concat(r.Detalles.Select(Function(d) d.Uuid & "|" & d.Codigo & "|" & d.Mensaje)).ToArray())
            Case "CambiarPassword"
                cuenta.Password = P(s, "passwordNuevo")
                Return Arreglo("0", "Contraseña cambiada")
            Case "ConsultarCreditos"
                Return Arreglo("0", "", cuenta.Creditos.ToString())
            Case "ConsultarTimbrePorReferencia", "GeneraCBB"
                doc = documentos.Values.LastOrDefault(Function(d) d.Ambiente = ruta AndAlso d.Referencia = P(s, "Referencia") AndAlso String.Equals(d.Emisor, P(s, "RFCEmisor"), StringComparison.OrdinalIgnoreCase))
            Case Else
                doc = Buscar(ruta, P(s, "UUID"), P(s, "RFCEmisor"))
        End Select
        If doc Is Nothing Then Return Arreglo("205", "UUID no encontrado")
        Select Case s.Name.LocalName
            Case "ConsultarTimbrePorReferencia" : Return Arreglo("0", "", doc.Xml, doc.Uuid)
            Case "GeneraCBB"
                Return Arreglo("0", "", "https://verificacfdi.facturaelectronica.sat.gob.mx/default.aspx?id=" & doc.Uuid & "&re=" & doc.Emisor & "&rr=" & doc.Receptor & "&tt=" & doc.Total & "&fe=" & Right(doc.Sello, 8))
            Case "ConfirmarRecepcion"
                doc.Recibido = True
                Return Arreglo("0", "Recepción confirmada", doc.Uuid)
            Case "ObtenerXML" : Return Arreglo("0", "", doc.Xml)
            Case "ObtenerAcuseEnvio"
                Return Arreglo("0", "", <AcuseRecepcion UUID=<%= doc.Uuid %> RfcEmisor=<%= doc.Emisor %> FechaTimbrado=<%= doc.Fecha %> Referencia=<%= doc.Referencia %> Estatus="Timbrado"/>.ToString())
            Case "ObtenerAcuseCancelacion"
                If doc.Acuse Is Nothing Then Return Arreglo("205", "El UUID no tiene acuse de cancelación")
                Return Arreglo("0", "", doc.Acuse)
            Case "ConsultarComplementoTimbre" : Return Arreglo("0", "", doc.Timbre)
            Case "ConsultarEstadoComprobante" : Return Arreglo("0", "", If(doc.Cancelado, "Cancelado", "Vigente"), If(doc.Recibido, "Recibido", "No recibido"))
        End Select
        Throw New FallaSoap("Operación desconocida " & s.Name.LocalName)
    End Function

    Private Shared Function Arreglo(ByVal ParamArray valores() As String) As XElement
        Return <r><%= From v In valores Select <string><%= v %></string> %></r>
    End Function

    Private Function Buscar(ByVal ambiente As String, ByVal uuid As String, Optional ByVal emisor As String = Nothing) As Documento
        Dim doc As Documento = Nothing
        If uuid Is Nothing OrElse Not documentos.TryGetValue(uuid, doc) OrElse doc.Ambiente <> ambiente Then Return Nothing
        If emisor IsNot Nothing AndAlso Not String.Equals(doc.Emisor, emisor, StringComparison.OrdinalIgnoreCase) Then Return Nothing
        Return doc
    End Function

    ''' <summary>
    ''' Adds a TimbreFiscalDigital with a new UUID and the stamping date to the document's
    ''' Complemento and keeps it. Nothing, with codigo and mensaje, when it is refused.
    ''' </summary>
    Private Function Timbrar(ByVal ambiente As String, ByVal usuario As String, ByVal xml As String, ByVal referencia As String, ByVal raizEsperada As String, ByVal gastaCredito As Boolean, ByRef codigo As Integer, ByRef mensaje As String) As Documento
        Dim cfdi As XDocument
        Try
            cfdi = XDocument.Parse(xml)
        Catch ex As Exception
            codigo = 301 : mensaje = "XML mal formado: " & ex.Message
            Return Nothing
        End Try
        Dim raiz = cfdi.Root
        ' Only the root's prefixed name is checked; the seal, the certificate and the schema are
        ' not validated here, unlike a PAC, which SAT's rules require to validate them before
        ' stamping.
        If raiz.GetPrefixOfNamespace(raiz.Name.Namespace) & ":" & raiz.Name.LocalName <> raizEsperada Then
            codigo = 302 : mensaje = "El documento no es un " & raizEsperada
            Return Nothing
        End If
        If gastaCredito Then
            If cuentas(usuario).Creditos <= 0 Then
                codigo = 303 : mensaje = "La cuenta no tiene créditos"
                Return Nothing
            End If
            cuentas(usuario).Creditos -= 1
        End If

        Dim doc As New Documento With {.Ambiente = ambiente, .Uuid = Guid.NewGuid().ToString().ToUpper(), .Fecha = Date.Now.ToString("yyyy-MM-ddTHH:mm:ss"), .Referencia = referencia,
            .Emisor = Valor(raiz, "Emisor", "Rfc", "RFCEmisor", "RfcE"), .Receptor = Valor(raiz, "Receptor", "Rfc", "RFCRecep", "RfcR"),
            .Total = Valor(raiz, raiz.Name.LocalName, "Total", "montoTotOperacion", "MontoTotOperacion"), .Sello = Valor(raiz, raiz.Name.LocalName, "Sello")}
        Dim tfd As XNamespace = EspacioTimbre
        ' This TimbreFiscalDigital has no SelloSAT or NoCertificadoSAT and a fixed RfcProvCertif,
        ' unlike SAT's TimbreFiscalDigital 1.1, which requires SAT's seal, SAT's certificate
        ' number and the stamping PAC's own RFC.
        Dim timbre = New XElement(tfd + "TimbreFiscalDigital", New XAttribute(XNamespace.Xmlns + "tfd", EspacioTimbre), New XAttribute("Version", "1.1"),
            New XAttribute("UUID", doc.Uuid), New XAttribute("FechaTimbrado", doc.Fecha), New XAttribute("RfcProvCertif", "XAXX010101000"), New XAttribute("SelloCFD", doc.Sello))
        Dim complemento = raiz.Element(raiz.Name.Namespace + "Complemento")
        If complemento Is Nothing Then
            complemento = New XElement(raiz.Name.Namespace + "Complemento")
            raiz.Add(complemento)
        End If
        complemento.Add(timbre)
        doc.Timbre = timbre.ToString(SaveOptions.DisableFormatting)
        doc.Xml = If(cfdi.Declaration Is Nothing, "", cfdi.Declaration.ToString()) & raiz.ToString(SaveOptions.DisableFormatting)
        documentos(doc.Uuid) = doc
        Return doc
    End Function

    ' The first of the attributes named, on the element named or any element within it.
    Private Shared Function Valor(ByVal raiz As XElement, ByVal elemento As String, ByVal ParamArray atributos() As String) As String
        For Each e In raiz.DescendantsAndSelf().Where(Function(x) x.Name.LocalName = elemento).SelectMany(Function(x) x.DescendantsAndSelf())
            For Each a In atributos
                If e.Attribute(a) IsNot Nothing Then Return e.Attribute(a).Value
            Next
        Next
        Return ""
    End Function

    Private Class Detalle
        Public Uuid, Codigo, Mensaje, EsCancelable As String
    End Class

    Private Class Cancelacion
        Public Exitosa As Boolean
        Public Codigo, Mensaje, Detallado, Acuse As String
        Public Detalles As New List(Of Detalle)
    End Class

    ''' <summary>
    ''' Cancels the UUIDs of the request's list (strings, or items with UUID, RFCReceptor, Total,
    ''' Motivo and FolioSustitucion) among the documents of emisor, after opening the PKCS#12 it
    ''' was sent with its password. A request refused as a whole (rechazo, or a PKCS#12 that
    ''' doesn't open) gives each UUID that code and message.
    ''' </summary>
    Private Function Cancelar(ByVal ambiente As String, ByVal emisor As String, ByVal s As XElement, ByVal rechazo As String) As Cancelacion
        Dim r As New Cancelacion With {.Codigo = "300", .Mensaje = rechazo}
        Dim lista = s.Elements().FirstOrDefault(Function(x) x.HasElements)
        Dim items = If(lista Is Nothing, New XElement() {}, lista.Elements().ToArray())
        If rechazo Is Nothing Then
            Try
                Dim almacen As New Pkcs12Store(New MemoryStream(Convert.FromBase64String(P(s, "certificadoPKCS12_Base64"))), If(P(s, "passwordPKCS12"), "").ToCharArray())
                If Not almacen.Aliases.Cast(Of String)().Any(Function(a) almacen.IsKeyEntry(a)) Then Throw New IOException("El PKCS#12 no tiene llave privada")
            Catch ex As Exception
                r.Codigo = "304" : r.Mensaje = "No se pudo abrir el PKCS#12" : r.Detallado = ex.Message
            End Try
        End If
        If r.Mensaje IsNot Nothing Then
            For Each item In items
                r.Detalles.Add(New Detalle With {.Uuid = If(item.HasElements, P(item, "UUID"), item.Value), .Codigo = r.Codigo, .Mensaje = r.Mensaje})
            Next
            Return r
        End If

        Dim fecha = Date.Now.ToString("yyyy-MM-ddTHH:mm:ss")
        ' This acuse is an unsigned element, unlike SAT's cancellation acuse, which carries SAT's
        ' XML signature.
        Dim acuse = <Acuse Fecha=<%= fecha %> RfcEmisor=<%= emisor %>/>
        Dim cancelados As New List(Of Documento)
        For Each item In items
            Dim uuid = If(item.HasElements, P(item, "UUID"), item.Value)
            Dim doc = Buscar(ambiente, uuid, emisor)
            If doc IsNot Nothing AndAlso item.HasElements Then
                Dim total = P(item, "Total")
                If (P(item, "RFCReceptor") IsNot Nothing AndAlso Not String.Equals(P(item, "RFCReceptor"), doc.Receptor, StringComparison.OrdinalIgnoreCase)) OrElse
                   (total IsNot Nothing AndAlso Decimal.Parse(total, Globalization.CultureInfo.InvariantCulture) <> Decimal.Parse(doc.Total, Globalization.CultureInfo.InvariantCulture)) Then doc = Nothing
            End If
            Dim detalle As New Detalle With {.Uuid = uuid}
            If doc Is Nothing Then
                detalle.Codigo = "205" : detalle.Mensaje = "UUID no encontrado" : detalle.EsCancelable = "No cancelable"
            ElseIf doc.Cancelado Then
                detalle.Codigo = "202" : detalle.Mensaje = "UUID previamente cancelado" : detalle.EsCancelable = "Cancelable sin aceptación"
            Else
                detalle.Codigo = "201" : detalle.Mensaje = "Solicitud de cancelación exitosa" : detalle.EsCancelable = "Cancelable sin aceptación"
                doc.Cancelado = True
                cancelados.Add(doc)
            End If
            acuse.Add(<Folios UUID=<%= uuid %> EstatusUUID=<%= detalle.Codigo %> Motivo=<%= If(item.HasElements, P(item, "Motivo"), Nothing) %> FolioSustitucion=<%= If(item.HasElements, P(item, "FolioSustitucion"), Nothing) %>/>)
            r.Detalles.Add(detalle)
        Next
        r.Acuse = acuse.ToString(SaveOptions.DisableFormatting)
        For Each doc In cancelados
            doc.Acuse = r.Acuse
        Next
        Dim primerError = r.Detalles.FirstOrDefault(Function(d) d.Codigo <> "201")
        r.Exitosa = items.Length > 0 AndAlso primerError Is Nothing
        If Not r.Exitosa Then
            r.Codigo = If(primerError Is Nothing, "205", primerError.Codigo)
            r.Mensaje = If(primerError Is Nothing, "Lista de UUID vacía", "No se canceló cada UUID")
        End If
        Return r
    End Function

    Private Shared Function RespuestaCancelacion(ByVal c As Cancelacion) As XElement
        Return <r><OperacionExitosa><%= If(c.Exitosa, "true", "false") %></OperacionExitosa>
                   <DetallesCancelacion><%= From d In c.Detalles Select
                       <DetalleCancelacion><CodigoResultado><%= d.Codigo %></CodigoResultado><MensajeResultado><%= d.Mensaje %></MensajeResultado><UUID><%= d.Uuid %></UUID><EsCancelable><%= d.EsCancelable %></EsCancelable></DetalleCancelacion> %>
                   </DetallesCancelacion>
                   <%= If(c.Acuse Is Nothing, Nothing, <XMLAcuse><%= c.Acuse %></XMLAcuse>) %>
                   <MensajeError><%= c.Mensaje %></MensajeError><MensajeErrorDetallado><%= c.Detallado %></MensajeErrorDetallado></r>
    End Function

End Class
