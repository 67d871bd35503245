' Stamps or cancels one CFDI through a PAC web service, driven by a single configuration string
' given to the constructor. The constructor passes that string and the private fields to
' Modulo.inicializaVariables, then LeerUrl loads the test and production endpoint URLs from
' RutasPac.xml beside the executable. AsignarAccion chooses a stamping or cancelling routine from
' mAccion and mModoPruebas. The routines return nothing. They report through shared fields
' instead: Ack gets the stamped XML or the cancellation receipt, and CodigoError and
' DescripcionError get failures. Callers therefore read those properties after AsignarAccion
' returns.
Imports System.IO
Imports System.Globalization
Imports System.Net
Imports System.Threading
Imports FirmaSAT
Imports CryptoSysPKI
Imports Log.Service.Contract.Constants

Public Class FI

    ''' <summary>
    ''' Request inputs; mAccion is the only one AsignarAccion inspects, and mUser and mpwd go as
    ''' credentials on every web service call below.
    ''' </summary>
    Dim mUser, mpwd, mIDsesion, mAccion As String 'variables de entrada
    ''' <summary>
    ''' Certificate and key locations; mPwdKey both unlocks the key when the PEM bundle is built and
    ''' is sent again with each cancellation request.
    ''' </summary>
    Dim mRutaCer, mRutaKey, mPwdKey, mPwdPfx As String 'seguridad
    Dim mUuidArray() As String
    ''' <summary>
    ''' In cancelaCFDi, an empty mRfcReceptor or mTotal is replaced by the matching attribute read
    ''' from the CFDI XML at mRutaXMLCFDI; a non-empty value is used as given.
    ''' </summary>
    Dim mUuid, mRfc, mRfcReceptor, mTotal As String
    Dim mRespuesta() As String
    Dim mPfx() As Byte
    ''' <summary>
    ''' Output fields exposed through Ack, CodigoError and DescripcionError; routines overwrite them
    ''' in place, so any value not replaced keeps what the constructor put there.
    ''' </summary>
    Dim mack, mCodigoError, mDescripcionError As String 'Mensaje de salida
    Dim mtext, mFecha As String
    Dim mSelloCancelacion() As Byte
    Dim mRutaArchivo, mRutaArchivoAddenda, mRutaXMLCFDI, mXml As String
    ''' <summary>
    ''' Chooses test or production URLs and, in AsignarAccion, which stamping routine runs.
    ''' </summary>
    Dim mModoPruebas As Boolean
    Dim m_Success As Boolean
    Dim Modulo As New Modulo.Modulo
    Dim mToken, mCuenta, mRutaArchivoOut As String
    ''' <summary>
    ''' mGuardarLog makes cancelaCFDi write diagnostic text files in the application's startup
    ''' folder.
    ''' </summary>
    Dim mGuardaArchivo, mUsarFirmaSat, mGuardarLog As Boolean
    Dim mLog As String
    Dim mCFDSDK As Boolean
    ''' <summary>
    ''' Set only by LeerUrl; these stay Nothing if the XML file lacks the attributes.
    ''' </summary>
    Dim mRutaWebServicePruebas, mRutaWebServiceProd As String
    Dim mRutaRetTimbrarPruebas, mRutaRetTimbrarProd As String
    Dim TiempoEspera As Integer
    ''' <summary>
    ''' Copied into the cancellation detail as Motivo and FolioSustitucion without any check.
    ''' </summary>
    Dim mMotivoCancelacion, mUuidSustitucion As String
    ''' <summary>
    ''' Process-wide logger instance shared by every routine for Info and Error entries.
    ''' </summary>
    Private _log As Global.Log.Service.Manager.LogManager = Global.Log.Service.Manager.LogManager.Instance

#Region "Funciones"
    ''' <summary>
    ''' Holds the successful result: stamped XML after stamping, or receipt plus summary after
    ''' cancelaCFDi.
    ''' </summary>
    Property Ack() As String
        Get
            Return mack
        End Get
        Set(ByVal value As String)
            mack = value
        End Set
    End Property

    Property CodigoError() As String
        Get
            Return mCodigoError
        End Get
        Set(ByVal value As String)
            mCodigoError = value
        End Set
    End Property

    Property DescripcionError() As String
        Get
            Return mDescripcionError
        End Get
        Set(ByVal value As String)
            mDescripcionError = value
        End Set
    End Property

    Property Text() As String
        Get
            Return mtext
        End Get
        Set(ByVal value As String)
            mtext = value
        End Set
    End Property

    Property Log() As String
        Get
            Return mLog
        End Get
        Set(ByVal value As String)
            mLog = value
        End Set
    End Property
#End Region

#Region "Metodos"

    ''' <summary>
    ''' All state comes from CadenaCFDI and RutasPac.xml, so an instance is ready for AsignarAccion
    ''' as soon as it is built.
    ''' </summary>
    Public Sub New(ByVal CadenaCFDI As String)
        Modulo.inicializaVariables(CadenaCFDI, mCFDSDK, mIDsesion, mAccion, mUser, mpwd, mRutaCer, mRutaKey, mPwdKey, mPwdPfx, mRfc, mFecha, mUuid, mRutaArchivo, mModoPruebas, mack, mCodigoError, mDescripcionError, mUuidArray, mToken, mCuenta, mRutaArchivoOut, mGuardaArchivo, mUsarFirmaSat, mGuardarLog, mRutaArchivoAddenda, mRutaXMLCFDI, mRfcReceptor, mTotal, TiempoEspera, mMotivoCancelacion, mUuidSustitucion)
        mLog = ""
        ' Endpoint URLs do not depend on CadenaCFDI; they come from the startup folder's
        ' RutasPac.xml.
        LeerUrl()
    End Sub

    ''' <summary>
    ''' An mAccion matching none of the three cases does nothing, leaving every output field as the
    ''' constructor set it.
    ''' </summary>
    Public Sub AsignarAccion()
        If mModoPruebas Then
            Select Case mAccion
                ' cancelaCFDi picks its own URL from mModoPruebas, so both modes call the same
                ' routine.
                Case "CANCELAR" : cancelaCFDi()
                Case "TIMBRAR" : SoloTimbrar()
                Case "SOLOTIMBRAR" : SoloTimbrar()
            End Select
        Else
            Select Case mAccion
                Case "CANCELAR" : cancelaCFDi()
                Case "TIMBRAR" : SoloTimbrarProd()
                Case "SOLOTIMBRAR" : SoloTimbrarProd()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Reads the file at mRutaArchivo and sends it to the retention service or the CFDI service
    ''' depending on its content, using the test URLs. On success it stores the returned XML in Ack.
    ''' On a service rejection it copies the code and message into the error fields and returns
    ''' before anything is saved.
    ''' </summary>
    Private Sub SoloTimbrar()
        Dim cadenaSello, response As String
        cadenaSello = Nothing : response = Nothing
        Try
            Sat.MakePipeStringFromXml(mRutaArchivo)

            ' If the file is missing, cadenaSello stays Nothing; InStr then returns 0, so the
            ' request goes to the CFDI service with no content.
            If My.Computer.FileSystem.FileExists(mRutaArchivo) Then cadenaSello = My.Computer.FileSystem.ReadAllText(mRutaArchivo)
            ' Per-request label built from the file name and the current time, each part padded to
            ' two digits; for example, F001.xml at 9:05:07 gives "F001 09/05/07".
            Dim Identificador = Path.GetFileNameWithoutExtension(mRutaArchivo) + " " + DateTime.Now.Hour.ToString("D2") + "/" + DateTime.Now.Minute.ToString("D2") + "/" + DateTime.Now.Second.ToString("D2")

            ' This global ServicePointManager setting sends request bodies without first waiting
            ' for a 100-Continue reply, and affects connections opened later by the whole process.
            ServicePointManager.Expect100Continue = False
            ' The presence of the retenciones:Retenciones prefix anywhere in the text is the only
            ' test for a retention document.
            If InStr(cadenaSello, "retenciones:Retenciones") > 0 Then
                Dim srv = New WSRetencion(mRutaRetTimbrarPruebas)
                Dim TimbrarRetenciones As RespuestaRetencion
                If mModoPruebas = True Then
                    TimbrarRetenciones = srv.TimbrarRetencionTest(mUser, mpwd, cadenaSello, Identificador)
                Else
                    TimbrarRetenciones = srv.TimbrarRetencion(mUser, mpwd, cadenaSello, Identificador)
                End If
                ' For retentions, success needs no response code and a non-empty XML result; any
                ' other combination is reported as an error.
                If TimbrarRetenciones.CodigoRespuesta = Nothing And TimbrarRetenciones.XMLResultado <> Nothing Then
                    response = TimbrarRetenciones.XMLResultado
                Else
                    mCodigoError = TimbrarRetenciones.CodigoRespuesta
                    mDescripcionError = TimbrarRetenciones.MensajeError
                    Exit Sub
                End If
            Else
                Dim selectPac = New WSCFDI33(mRutaWebServicePruebas)
                Dim TimbradoTest = selectPac.TimbrarCFDI(mUser, mpwd, cadenaSello, Identificador)
                ' For CFDI, only a response code of 0 counts as success; the XML result is then
                ' taken without further checks.
                If TimbradoTest.CodigoRespuesta = 0 Then
                    response = TimbradoTest.XMLResultado
                Else
                    mCodigoError = TimbradoTest.CodigoRespuesta
                    mDescripcionError = TimbradoTest.MensajeError
                    Exit Sub
                End If
            End If
            ' Reached only after a successful call; Modulo receives the input path, the addenda
            ' path, the stamped XML and mDescripcionError.
            Modulo.GuardarCFDIConAddenda(mRutaArchivo, mRutaArchivoAddenda, response, mDescripcionError)
            MyBase.Finalize()
            ' Both branches assign the same value, so Ack holds the stamped XML whatever mCFDSDK
            ' is.
            If mCFDSDK Then
                mack = response
            Else
                mack = response
            End If
        Catch ex As Exception
            ' Exceptions leave CodigoError untouched, so a caller seeing only DescripcionError set
            ' knows the failure did not come from a service code.
            _log.Write("CFDI.SoloTimbrar: " & ex.Message, LogMessageType.[Error])
            mDescripcionError = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as SoloTimbrar, but it uses the production URLs and the WSCFDI33Prod proxy for
    ''' ordinary CFDI.
    ''' </summary>
    Private Sub SoloTimbrarProd()
        Dim cadenaSello, response As String
        cadenaSello = Nothing : response = Nothing
        Try
            Sat.MakePipeStringFromXml(mRutaArchivo)

            If My.Computer.FileSystem.FileExists(mRutaArchivo) Then cadenaSello = My.Computer.FileSystem.ReadAllText(mRutaArchivo)
            Dim Identificador = Path.GetFileNameWithoutExtension(mRutaArchivo) + " " + DateTime.Now.Hour.ToString("D2") + "/" + DateTime.Now.Minute.ToString("D2") + "/" + DateTime.Now.Second.ToString("D2")

            ServicePointManager.Expect100Continue = False
            If InStr(cadenaSello, "retenciones:Retenciones") > 0 Then
                ' The retention client here gets the production retention URL from RutasPac.xml.
                Dim srv = New WSRetencion(mRutaRetTimbrarProd)
                Dim TimbrarRetenciones As RespuestaRetencion
                If mModoPruebas = True Then
                    TimbrarRetenciones = srv.TimbrarRetencionTest(mUser, mpwd, cadenaSello, Identificador)
                Else
                    TimbrarRetenciones = srv.TimbrarRetencion(mUser, mpwd, cadenaSello, Identificador)
                End If
                If TimbrarRetenciones.CodigoRespuesta = Nothing And TimbrarRetenciones.XMLResultado <> Nothing Then
                    response = TimbrarRetenciones.XMLResultado
                Else
                    mCodigoError = TimbrarRetenciones.CodigoRespuesta
                    mDescripcionError = TimbrarRetenciones.MensajeError
                    Exit Sub
                End If
            Else
                Dim selectPac = New WSCFDI33Prod.soapHttpEndpointHttps(mRutaWebServiceProd)
                Dim TimbradoProd = selectPac.TimbrarCFDI(mUser, mpwd, cadenaSello, Identificador)
                ' Same success rule as the test path: code 0 means XMLResultado is the stamped
                ' document.
                If TimbradoProd.CodigoRespuesta = 0 Then
                    response = TimbradoProd.XMLResultado
                Else
                    mCodigoError = TimbradoProd.CodigoRespuesta
                    mDescripcionError = TimbradoProd.MensajeError
                    Exit Sub
                End If
            End If
            Modulo.GuardarCFDIConAddenda(mRutaArchivo, mRutaArchivoAddenda, response, mDescripcionError)
            MyBase.Finalize()
            If mCFDSDK Then
                mack = response
            Else
                mack = response
            End If
        Catch ex As Exception
            _log.Write("CFDI.SoloTimbrarProd: " & ex.Message, LogMessageType.[Error])
            mDescripcionError = ex.Message
        End Try
    End Sub

    'Cancela el CFDi
    Public Sub cancelaCFDi()
        ' Captured before the culture change below so the Finally block can put the thread back
        ' exactly as it was, on every exit path.
        Dim culturaAnterior = Thread.CurrentThread.CurrentCulture
        Try
            Dim lsRuta, cadenaSelloCancelacion As String
            Dim lsCoincidencia As String = ""

            'permite el envio de datos TLS 1.2
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

            ' lResultadoCancelacion first holds the raw CFDI text for logging, then is rebuilt as
            ' the summary sent back through Ack.
            Dim lsRfcReceptor, lsTotal, lResultadoCancelacion As String

            'Formatear numeros de acuerdo al idioma Español 
            Dim culture = New CultureInfo("es-ES")
            ' CancelarFact.Total is filled from a string with the thread culture. Plain es-ES uses
            ' "." as the group separator, so "1160.00" would read as 116000. Setting "." as the
            ' decimal separator makes it read as 1160. The previous culture is restored when the
            ' method returns.
            culture.NumberFormat.CurrencyDecimalSeparator = "."
            culture.NumberFormat.NumberDecimalSeparator = "."
            'asignamos la cultura al hilo de la aplicación
            Thread.CurrentThread.CurrentCulture = culture


            ' The bundle path sits beside the key file; for example, C:\certs\emisor.key gives
            ' C:\certs\emisor_pfx.pem.
            lsRuta = System.IO.Path.GetDirectoryName(mRutaKey) + "\" + System.IO.Path.GetFileNameWithoutExtension(mRutaKey) + "_pfx.pem"
            ' A bundle left at lsRuta by an earlier call is only read when MakeFile succeeds (0).
            Dim resultadoPfx As Integer = Pfx.MakeFile(lsRuta, mRutaCer, mRutaKey, mPwdKey, "", Pfx.Options.FormatPem)

            If resultadoPfx = 0 AndAlso File.Exists(lsRuta) Then
                ' Removing only the armor lines leaves the base64 body, with its line breaks, as
                ' the string sent to the service.
                cadenaSelloCancelacion = My.Computer.FileSystem.ReadAllText(lsRuta)
                cadenaSelloCancelacion = cadenaSelloCancelacion.Replace("-----BEGIN PKCS12-----", "")
                cadenaSelloCancelacion = cadenaSelloCancelacion.Replace("-----END PKCS12-----", "")
                ' The Rfc attribute of cfdi:Receptor is used when the configuration string left
                ' the receptor empty.
                If mRfcReceptor = "" Then
                    lsRfcReceptor = Sat.GetXmlAttribute(mRutaXMLCFDI, "Rfc", "cfdi:Receptor")
                Else
                    lsRfcReceptor = mRfcReceptor
                End If
                ' The Total attribute of cfdi:Comprobante is read as text and converted later
                ' under the culture set above.
                If mTotal = "" Then
                    lsTotal = Sat.GetXmlAttribute(mRutaXMLCFDI, "Total", "cfdi:Comprobante")
                Else
                    lsTotal = mTotal
                End If

                ' Records the total actually used, so a wrong value can be traced to either the
                ' configuration or the XML.
                If mGuardarLog = True Then
                    Dim lsRutaLog = System.Windows.Forms.Application.StartupPath & "\log_FELCDFITotal.txt"
                    Modulo.ConstruirArchivoTexto(lsRutaLog, lsTotal, "")
                End If


                ' A missing CFDI file only sets the message; execution continues to the service
                ' call, and this text stays unless a later branch replaces it.
                If My.Computer.FileSystem.FileExists(mRutaXMLCFDI) Then
                    lResultadoCancelacion = My.Computer.FileSystem.ReadAllText(mRutaXMLCFDI)
                    If mGuardarLog = True Then
                        Dim lsRutaLog = System.Windows.Forms.Application.StartupPath & "\log_CFDIaCancelar.txt"
                        Modulo.ConstruirArchivoTexto(lsRutaLog, lResultadoCancelacion, "")
                    End If
                Else
                    mDescripcionError = "No se encontró el archivo " & mRutaXMLCFDI
                End If

                ' The proxy's URL is replaced with the configured test or production address.
                Dim client = New WSCFDI33Timbrado.soapHttpEndpoint()
                Dim CancelarFact = New WSCFDI33Timbrado.DetalleCFDICancelacion()

                If mModoPruebas Then
                    client.Url = mRutaWebServicePruebas
                Else
                    client.Url = mRutaWebServiceProd
                End If
                ' A one-element array (upper bound 0), because only one UUID is cancelled per
                ' call.
                Dim listaCfdis(0) As WSCFDI33Timbrado.DetalleCFDICancelacion
                CancelarFact.Total = lsTotal
                CancelarFact.UUID = mUuid
                CancelarFact.RFCReceptor = lsRfcReceptor
                ' With XmlSerializer-generated proxies, the Specified flag must be True or Total
                ' is left out of the request.
                CancelarFact.TotalSpecified = True
                CancelarFact.Motivo = mMotivoCancelacion
                CancelarFact.FolioSustitucion = mUuidSustitucion
                listaCfdis(0) = CancelarFact
                ' Convert.ToString formats Total under the temporary culture, so 1160 is logged as
                ' 1160 with "." if decimals appear.
                Dim lsDatosEnviados As String = "CFDI Total=" & Convert.ToString(listaCfdis(0).Total) & vbCrLf &
                "CFDI RFC Receptor=" & listaCfdis(0).RFCReceptor & vbCrLf &
                "CFDI UUID=" & listaCfdis(0).UUID & vbCrLf &
                "CFDI RFC Emisor=" & mRfc & vbCrLf
                ' Logged through _log on every call, independent of mGuardarLog.
                _log.Write("Datos: " & lsDatosEnviados, LogMessageType.Info)

                If mGuardarLog = True Then
                    Dim lsRutaLog = System.Windows.Forms.Application.StartupPath & "\log_DatosEnviados.txt"
                    Modulo.ConstruirArchivoTexto(lsRutaLog, lsDatosEnviados, "")
                End If

                Dim DetallesCancelacion As List(Of WSCFDI33Timbrado.DetalleCancelacion)
                _log.Write("Inicia cancelación: ", LogMessageType.Info)
                ' The service receives the issuer RFC, the single detail, the base64 bundle and
                ' the key password; a Nothing response makes the next line throw into the Catch.
                Dim Resultado As WSCFDI33Timbrado.RespuestaCancelacion = client.CancelarCFDI(mUser, mpwd, mRfc, listaCfdis, cadenaSelloCancelacion, mPwdKey)
                _log.Write("Respuesta: " & Resultado.MensajeError, LogMessageType.Info)
                ' Only the first detail is examined; a non-empty MensajeResultado is taken as a
                ' processed request and triggers the receipt lookup.
                If Resultado.DetallesCancelacion IsNot Nothing Then
                    If Resultado.DetallesCancelacion(0).MensajeResultado <> "" Then
                        ' The receipt is fetched in a second call by UUID, not taken from the
                        ' cancellation response.
                        Dim AcuseObtenido As WSCFDI33Timbrado.RespuestaTFD33 = client.ObtenerAcuseCancelacion(mUser, mpwd, mUuid)
                        Dim Acuse As String = AcuseObtenido.XMLResultado
                        DetallesCancelacion = Resultado.DetallesCancelacion.ToList()
                        ' Combines the first detail, the overall success flag and the messages
                        ' from both calls into one text block for the caller.
                        lResultadoCancelacion = "<RespuestaPac>" & vbCrLf &
                        "<UUID>" & DetallesCancelacion(0).UUID & "</UUID>" & vbCrLf &
                        "<CodigoResultado>" & DetallesCancelacion(0).CodigoResultado & "</CodigoResultado>" & vbCrLf &
                        "<EsCancelable>" & DetallesCancelacion(0).EsCancelable & "</EsCancelable>" & vbCrLf &
                        "<MensajeResultado>" & DetallesCancelacion(0).MensajeResultado & "</MensajeResultado>" & vbCrLf &
                        "<OperacionExitosa>" & Convert.ToString(Resultado.OperacionExitosa) & "</OperacionExitosa>" & vbCrLf &
                        "<MensajeError>" & Resultado.MensajeError & " " & AcuseObtenido.MensajeError & " " & AcuseObtenido.MensajeErrorDetallado & "</MensajeError>" & vbCrLf &
                        "</RespuestaPac>"
                        ' Without a receipt, Ack is just the summary; with one, Ack is receipt
                        ' then summary, and the receipt alone is written to mRutaArchivo.
                        If IsNothing(Acuse) Then
                            mack = lResultadoCancelacion
                        Else

                            mack = Acuse & vbCrLf & lResultadoCancelacion
                            Modulo.ConstruirArchivoTexto(mRutaArchivo, Acuse, mDescripcionError)
                        End If

                    Else
                        ' The service answered but the first detail had no message, so only the
                        ' response-level errors are reported.
                        mDescripcionError = Resultado.MensajeError & ". " & Resultado.MensajeErrorDetallado
                    End If
                Else
                    mDescripcionError = Resultado.MensajeError & ". " & Resultado.MensajeErrorDetallado
                End If
            Else
                mDescripcionError = "No se puede leer el archivo pfx, verifique ruta y permisos " & lsRuta
            End If
        Catch ex As Exception
            _log.Write("CFDI.cancelaCFDi: " & ex.Message, LogMessageType.[Error])
            ' VB fills Err when the Catch runs, so its number is stored as text in CodigoError
            ' next to the message.
            mCodigoError = Err.Number
            mDescripcionError = ex.Message
            _log.Write("Error: " & ex.Message, LogMessageType.[Error])
        Finally
            ' Runs after success, errors and exceptions alike, so the calling thread's culture is
            ' always restored.
            Thread.CurrentThread.CurrentCulture = culturaAnterior
        End Try
    End Sub

    'Cancelar CFDI anterior
    Public Sub cancelaCFDiAnt()
        ' Cancels one UUID through the WSCFDI33 proxy at the test URL, sending neither total nor
        ' receptor. On success Ack is the service's XMLAcuse, also written to mRutaArchivo. On
        ' failure DescripcionError gets a pipe-joined list of the messages and of each detail's
        ' code, message and UUID.
        Try
            Dim lsRuta As String
            Dim resultado As Integer
            Dim cadenaSelloCancelacion As String
            Dim Detalles = ""
            ' For example, C:\certs\emisor.key gives C:\certs\\emisor_pfx.pem here.
            lsRuta = System.IO.Path.GetDirectoryName(mRutaKey) + "\\" + System.IO.Path.GetFileNameWithoutExtension(mRutaKey) + "_pfx.pem"
            resultado = Pfx.MakeFile(lsRuta, mRutaCer, mRutaKey, mPwdKey, "", Pfx.Options.FormatPem)
            If resultado = 0 AndAlso File.Exists(lsRuta) Then
                cadenaSelloCancelacion = My.Computer.FileSystem.ReadAllText(lsRuta)
                cadenaSelloCancelacion = cadenaSelloCancelacion.Replace("-----BEGIN PKCS12-----", "")
                cadenaSelloCancelacion = cadenaSelloCancelacion.Replace("-----END PKCS12-----", "")

                Dim client = New WSCFDI33(mRutaWebServicePruebas)
                Dim DetallesCancelacion As List(Of DetalleCancelacion)
                Dim CancelarFact = client.CancelarCFDI(mUser, mpwd, mRfc, New String() {mUuid}, cadenaSelloCancelacion, mPwdKey)

                ' Success is decided by OperacionExitosa alone, not by the individual detail
                ' codes.
                If CancelarFact.OperacionExitosa = True Then
                    DetallesCancelacion = CancelarFact.DetallesCancelacion.ToList()
                    For Each tmpcan In DetallesCancelacion
                        Detalles = Detalles & Trim(tmpcan.CodigoResultado) & "|"
                        Detalles = Detalles & Trim(tmpcan.MensajeResultado) & "|"
                        Detalles = Detalles & Trim(tmpcan.UUID) & "|"
                    Next tmpcan
                    mack = CancelarFact.XMLAcuse
                    Modulo.ConstruirArchivoTexto(mRutaArchivo, mack, mDescripcionError)
                Else
                    ' Failure text looks like "error|detailed error|code|message|uuid|", with one
                    ' code, message and uuid triple per detail.
                    Detalles = CancelarFact.MensajeError & "|"
                    Detalles = Detalles & CancelarFact.MensajeErrorDetallado & "|"
                    ' A Nothing DetallesCancelacion makes ToList throw, which lands in the Catch
                    ' and replaces the built text with the exception message.
                    DetallesCancelacion = CancelarFact.DetallesCancelacion.ToList()
                    For Each tmpcan In DetallesCancelacion
                        Detalles = Detalles & Trim(tmpcan.CodigoResultado) & "|"
                        Detalles = Detalles & Trim(tmpcan.MensajeResultado) & "|"
                        Detalles = Detalles & Trim(tmpcan.UUID) & "|"
                    Next tmpcan
                    mDescripcionError = Detalles
                End If
            Else
                mDescripcionError = "No se puede leer el archivo pfx, verifique ruta y permisos " & lsRuta
            End If

        Catch ex As Exception
            _log.Write("CFDI.cancelaCFDiAnt: " & ex.Message, LogMessageType.[Error])
            mCodigoError = Err.Number
            mDescripcionError = ex.Message
        End Try
    End Sub

    'Cancela el CFDi de producción
    Public Sub cancelaCFDiProd()
        ' Same flow as cancelaCFDiAnt, but through the WSCFDI33Prod proxy at the production URL;
        ' its detail type comes from that proxy.
        Try
            Dim lsRuta As String
            Dim resultado As Integer
            Dim cadenaSelloCancelacion As String
            Dim Detalles = ""
            lsRuta = System.IO.Path.GetDirectoryName(mRutaKey) + "\\" + System.IO.Path.GetFileNameWithoutExtension(mRutaKey) + "_pfx.pem"
            resultado = Pfx.MakeFile(lsRuta, mRutaCer, mRutaKey, mPwdKey, "", Pfx.Options.FormatPem)
            If resultado = 0 AndAlso File.Exists(lsRuta) Then
                cadenaSelloCancelacion = My.Computer.FileSystem.ReadAllText(lsRuta)
                cadenaSelloCancelacion = cadenaSelloCancelacion.Replace("-----BEGIN PKCS12-----", "")
                cadenaSelloCancelacion = cadenaSelloCancelacion.Replace("-----END PKCS12-----", "")

                Dim client = New WSCFDI33Prod.soapHttpEndpointHttps(mRutaWebServiceProd)
                Dim DetallesCancelacion As List(Of WSCFDI33Prod.DetalleCancelacion)
                Dim CancelarFact = client.CancelarCFDI(mUser, mpwd, mRfc, New String() {mUuid}, cadenaSelloCancelacion, mPwdKey)

                If CancelarFact.OperacionExitosa = True Then
                    DetallesCancelacion = CancelarFact.DetallesCancelacion.ToList()
                    For Each tmpcan In DetallesCancelacion
                        Detalles = Detalles & Trim(tmpcan.CodigoResultado) & "|"
                        Detalles = Detalles & Trim(tmpcan.MensajeResultado) & "|"
                        Detalles = Detalles & Trim(tmpcan.UUID) & "|"
                    Next tmpcan
                    mack = CancelarFact.XMLAcuse
                    Modulo.ConstruirArchivoTexto(mRutaArchivo, mack, mDescripcionError)
                Else
                    Detalles = CancelarFact.MensajeError & "|"
                    Detalles = Detalles & CancelarFact.MensajeErrorDetallado & "|"
                    DetallesCancelacion = CancelarFact.DetallesCancelacion.ToList()
                    For Each tmpcan In DetallesCancelacion
                        Detalles = Detalles & Trim(tmpcan.CodigoResultado) & "|"
                        Detalles = Detalles & Trim(tmpcan.MensajeResultado) & "|"
                        Detalles = Detalles & Trim(tmpcan.UUID) & "|"
                    Next tmpcan
                    mDescripcionError = Detalles
                End If
            Else
                mDescripcionError = "No se puede leer el archivo pfx, verifique ruta y permisos " & lsRuta
            End If

        Catch ex As Exception
            ' As in the other routines, the exception message replaces any partial failure text
            ' already built.
            _log.Write("CFDI.cancelaCFDiProd: " & ex.Message, LogMessageType.[Error])
            mCodigoError = Err.Number
            mDescripcionError = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Each URL is read as an attribute of the FACTURAINTELIGENTE element in RutasPac.xml, found in
    ''' the startup folder rather than the working directory.
    ''' </summary>
    Public Sub LeerUrl()
        Dim PathURL As String = System.Windows.Forms.Application.StartupPath & "\RutasPac.xml"
        mRutaWebServiceProd = Sat.GetXmlAttribute(PathURL, "WebServiceProd", "FACTURAINTELIGENTE")
        mRutaWebServicePruebas = Sat.GetXmlAttribute(PathURL, "WebServicePruebas", "FACTURAINTELIGENTE")
        mRutaRetTimbrarPruebas = Sat.GetXmlAttribute(PathURL, "WSRetencionPruebas", "FACTURAINTELIGENTE")
        mRutaRetTimbrarProd = Sat.GetXmlAttribute(PathURL, "WSRetencionProd", "FACTURAINTELIGENTE")
    End Sub
#End Region

End Class
