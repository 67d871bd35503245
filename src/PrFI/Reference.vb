Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PrFI
    
    ''' <summary>
    ''' One instance holds one service address and one credential setting. Each service operation
    ''' appears as a blocking method, a pair of Async overloads with and without a state object, and
    ''' a Completed event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="FI_TFDSoap", [Namespace]:="https://www.appfacturainteligente.com/WS-FI")>  _
    Public Class FI_TFD
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One callback field per operation, each filled on the first asynchronous call of that
        ''' operation.
        ''' </summary>
        Private TimbrarCFDIPruebaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Used only by TimbrarCFDAsync and OnTimbrarCFDOperationCompleted. Each of the fields that
        ''' follow is paired the same way with the operation in its name. Once a field is set it is
        ''' never cleared, so the delegate lives as long as the client object.
        ''' </summary>
        Private TimbrarCFDOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CancelarCFDIOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConfirmarRecepcionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ObtenerXMLOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ObtenerAcuseEnvioOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ObtenerAcuseCancelacionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CambiarPasswordOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultarComplementoTimbreOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultarTimbrePorReferenciaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultarEstadoComprobanteOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConsultarCreditosOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' A new operation needs its own field here, its own Completed event and its own
        ''' On...OperationCompleted method. No field is shared between operations, and sharing one
        ''' would send a response to the wrong event.
        ''' </summary>
        Private GeneraCBBOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has set UseDefaultCredentials or the constructor found a non-local
        ''' address. While it is false, the Url setter may switch default credentials off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            ' The base constructor runs first, so the base address is still unset when the next
            ' line assigns Url. The Url setter's local-address test on that old value therefore
            ' comes out false, and the first assignment cannot change the credentials.
            MyBase.New
            ' The address comes from application settings. Assigning it through Me.Url runs the
            ' Shadows setter below rather than writing straight into the base.
            Me.Url = My.MySettings.Default.TelsaTo_PrFI_FI_TFD
            ' Default credentials are switched on only for a local address, and they are recorded
            ' as automatic so a later move to a remote address can undo them. For a remote
            ' starting address the flag becomes true instead, and later Url changes never touch
            ' the credentials, even a change to localhost.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This assignment goes through the Shadows property, and its setter marks the
                ' choice as explicit, so the flag is true just after this line.
                Me.UseDefaultCredentials = true
                ' Must come after the assignment above. With the two lines swapped, the flag would
                ' stay true, and the Url setter would never turn the credentials back off.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Both accessors use the base storage. The getter therefore returns the same address that
        ''' Invoke and InvokeAsync in the base class send requests to.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Worked case: the client is built with a localhost address on port 8080 and
                ' nothing else is set, so the flag is false. Setting Url to localhost on port 80
                ' makes all three tests true, because port 80 is below 1024, and default
                ' credentials go off. The new value is parsed only when the first two tests pass.
                ' In that state a malformed value throws UriFormatException before the base
                ' address changes; in every other state the value is stored without any check.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' When the client leaves a localhost address that switched on default
                    ' credentials by itself, this switches them off again so the Windows identity
                    ' is not sent to the new, non-local host. Writing MyBase here instead of Me
                    ' keeps the explicit flag false.
                    MyBase.UseDefaultCredentials = false
                End If
                ' This rule only applies when Url is set through a reference typed as FI_TFD,
                ' because the property is Shadows, not Overrides. Through a SoapHttpClientProtocol
                ' reference the base setter runs and the credential check is skipped.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Like Url, this is Shadows, so an assignment through a base-class reference leaves
        ''' useDefaultCredentialsSetExplicitly untouched.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' Reads straight from the base, so a change made through a SoapHttpClientProtocol
                ' reference also shows here.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Only the constructor ever writes the flag back to false, and it does so right
                ' after calling this setter. Any other caller's assignment leaves the flag true
                ' for the rest of the object's life.
                MyBase.UseDefaultCredentials = value
                ' Any assignment, even of the current value, marks the choice as the caller's.
                ' From then on the Url setter never changes UseDefaultCredentials again.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event TimbrarCFDIPruebaCompleted As TimbrarCFDIPruebaCompletedEventHandler
        
        '''<remarks/>
        Public Event TimbrarCFDCompleted As TimbrarCFDCompletedEventHandler
        
        '''<remarks/>
        Public Event CancelarCFDICompleted As CancelarCFDICompletedEventHandler
        
        '''<remarks/>
        Public Event ConfirmarRecepcionCompleted As ConfirmarRecepcionCompletedEventHandler
        
        '''<remarks/>
        Public Event ObtenerXMLCompleted As ObtenerXMLCompletedEventHandler
        
        '''<remarks/>
        Public Event ObtenerAcuseEnvioCompleted As ObtenerAcuseEnvioCompletedEventHandler
        
        '''<remarks/>
        Public Event ObtenerAcuseCancelacionCompleted As ObtenerAcuseCancelacionCompletedEventHandler
        
        '''<remarks/>
        Public Event CambiarPasswordCompleted As CambiarPasswordCompletedEventHandler
        
        '''<remarks/>
        Public Event ConsultarComplementoTimbreCompleted As ConsultarComplementoTimbreCompletedEventHandler
        
        '''<remarks/>
        Public Event ConsultarTimbrePorReferenciaCompleted As ConsultarTimbrePorReferenciaCompletedEventHandler
        
        '''<remarks/>
        Public Event ConsultarEstadoComprobanteCompleted As ConsultarEstadoComprobanteCompletedEventHandler
        
        '''<remarks/>
        Public Event ConsultarCreditosCompleted As ConsultarCreditosCompletedEventHandler
        
        '''<remarks/>
        Public Event GeneraCBBCompleted As GeneraCBBCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.appfacturainteligente.com/WS-FI/TimbrarCFDIPrueba", RequestNamespace:="https://www.appfacturainteligente.com/WS-FI", ResponseNamespace:="https://www.appfacturainteligente.com/WS-FI", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TimbrarCFDIPrueba(ByVal usuario As String, ByVal password As String, ByVal cadenaXML As String) As String()
            ' The operation name must match the name of this method, which carries the SOAP action
            ' attribute. The array must list the arguments in parameter order, because the base
            ' class serializes them against this method's signature. The elements are typed
            ' Object, so the compiler does not catch a swapped pair of strings. The call blocks
            ' the calling thread until the service answers, and a SOAP fault surfaces here as an
            ' exception.
            Dim results() As Object = Me.Invoke("TimbrarCFDIPrueba", New Object() {usuario, password, cadenaXML})
            ' The service's single return value arrives as element zero. The meaning of each
            ' position in the returned string array is set by the service, not by this class.
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub TimbrarCFDIPruebaAsync(ByVal usuario As String, ByVal password As String, ByVal cadenaXML As String)
            ' Starts the call with no state object, so the Completed handler receives Nothing as
            ' UserState.
            Me.TimbrarCFDIPruebaAsync(usuario, password, cadenaXML, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub TimbrarCFDIPruebaAsync(ByVal usuario As String, ByVal password As String, ByVal cadenaXML As String, ByVal userState As Object)
            ' The delegate is created on the first asynchronous call and reused for every later
            ' one. It is the only route from the base class back to the matching Completed event.
            If (Me.TimbrarCFDIPruebaOperationCompleted Is Nothing) Then
                ' AddressOf Me binds the delegate to this instance. Each client object therefore
                ' raises only its own Completed events, even when several clients share one
                ' thread.
                Me.TimbrarCFDIPruebaOperationCompleted = AddressOf Me.OnTimbrarCFDIPruebaOperationCompleted
            End If
            ' Returns at once. The callback is posted through the synchronization context captured
            ' when the call starts, so in a Windows Forms app that starts the call on the UI
            ' thread, the Completed event runs on that thread.
            Me.InvokeAsync("TimbrarCFDIPrueba", New Object() {usuario, password, cadenaXML}, Me.TimbrarCFDIPruebaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The parameter is Object to match SendOrPostCallback, the type of the field this method
        ''' is stored in. The base class passes the completion data through that untyped argument,
        ''' which is why the cast below is needed.
        ''' </summary>
        Private Sub OnTimbrarCFDIPruebaOperationCompleted(ByVal arg As Object)
            ' TimbrarCFDIPruebaCompletedEvent is the backing field Visual Basic creates for the
            ' event. It is Nothing while no handler is attached, and in that case the result,
            ' including any error, is dropped without notice.
            If (Not (Me.TimbrarCFDIPruebaCompletedEvent) Is Nothing) Then
                ' InvokeAsync hands its callback an InvokeCompletedEventArgs, so this cast holds
                ' for every call started above.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error and Cancelled are passed along with Results, so a handler has to check
                ' them before it reads the return value.
                RaiseEvent TimbrarCFDIPruebaCompleted(Me, New TimbrarCFDIPruebaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.appfacturainteligente.com/WS-FI/TimbrarCFD", RequestNamespace:="https://www.appfacturainteligente.com/WS-FI", ResponseNamespace:="https://www.appfacturainteligente.com/WS-FI", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TimbrarCFD(ByVal usuario As String, ByVal password As String, ByVal cadenaXML As String, ByVal referencia As String) As String()
            ' Same pattern as TimbrarCFDIPrueba, with referencia sent as a fourth element after
            ' the XML.
            Dim results() As Object = Me.Invoke("TimbrarCFD", New Object() {usuario, password, cadenaXML, referencia})
            ' CType here only checks the type; it does not convert. If element zero is Nothing,
            ' the method returns Nothing rather than an empty array, so callers should test the
            ' result before reading positions.
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub TimbrarCFDAsync(ByVal usuario As String, ByVal password As String, ByVal cadenaXML As String, ByVal referencia As String)
            ' Every call through this overload passes Nothing as state. Use the five-argument form
            ' when a later CancelAsync must pick out this particular call.
            Me.TimbrarCFDAsync(usuario, password, cadenaXML, referencia, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub TimbrarCFDAsync(ByVal usuario As String, ByVal password As String, ByVal cadenaXML As String, ByVal referencia As String, ByVal userState As Object)
            If (Me.TimbrarCFDOperationCompleted Is Nothing) Then
                Me.TimbrarCFDOperationCompleted = AddressOf Me.OnTimbrarCFDOperationCompleted
            End If
            ' The four elements must stay in the same order as the array in the blocking
            ' TimbrarCFD. The two are separate literals, so editing one does not change the other.
            Me.InvokeAsync("TimbrarCFD", New Object() {usuario, password, cadenaXML, referencia}, Me.TimbrarCFDOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The handler check runs here, when the response comes back, not when the call starts. A
        ''' handler attached after TimbrarCFDAsync returns but before this runs still receives the
        ''' result.
        ''' </summary>
        Private Sub OnTimbrarCFDOperationCompleted(ByVal arg As Object)
            If (Not (Me.TimbrarCFDCompletedEvent) Is Nothing) Then
                ' The cast gives typed access to Results, Error, Cancelled and UserState, which
                ' are passed one by one into the operation's own event args below.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' RaiseEvent calls each attached handler in turn on the current thread. An
                ' exception thrown by a handler leaves this method and stops the handlers after
                ' it.
                RaiseEvent TimbrarCFDCompleted(Me, New TimbrarCFDCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.appfacturainteligente.com/WS-FI/CancelarCFDI", RequestNamespace:="https://www.appfacturainteligente.com/WS-FI", ResponseNamespace:="https://www.appfacturainteligente.com/WS-FI", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CancelarCFDI(ByVal usuario As String, ByVal password As String, ByVal RFCEmisor As String, ByVal listaCFDI() As String, ByVal certificadoPKCS12_Base64 As String, ByVal passwordPKCS12 As String) As String()
            ' The PKCS#12 certificate travels Base64-encoded in the request together with its
            ' password. listaCFDI goes as a single array argument, so several invoices are
            ' cancelled in one request.
            Dim results() As Object = Me.Invoke("CancelarCFDI", New Object() {usuario, password, RFCEmisor, listaCFDI, certificadoPKCS12_Base64, passwordPKCS12})
            ' One String() comes back for the whole request, however many entries listaCFDI holds.
            ' How its positions relate to the listed invoices is set by the service.
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub CancelarCFDIAsync(ByVal usuario As String, ByVal password As String, ByVal RFCEmisor As String, ByVal listaCFDI() As String, ByVal certificadoPKCS12_Base64 As String, ByVal passwordPKCS12 As String)
            ' Nothing in this class checks the arguments. A Nothing listaCFDI or certificate
            ' string is forwarded as is and reaches the serializer unchanged.
            Me.CancelarCFDIAsync(usuario, password, RFCEmisor, listaCFDI, certificadoPKCS12_Base64, passwordPKCS12, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub CancelarCFDIAsync(ByVal usuario As String, ByVal password As String, ByVal RFCEmisor As String, ByVal listaCFDI() As String, ByVal certificadoPKCS12_Base64 As String, ByVal passwordPKCS12 As String, ByVal userState As Object)
            If (Me.CancelarCFDIOperationCompleted Is Nothing) Then
                Me.CancelarCFDIOperationCompleted = AddressOf Me.OnCancelarCFDIOperationCompleted
            End If
            ' The six arguments must stay in parameter order. RFCEmisor, the certificate and its
            ' password are all strings, so a swap would still compile and run.
            Me.InvokeAsync("CancelarCFDI", New Object() {usuario, password, RFCEmisor, listaCFDI, certificadoPKCS12_Base64, passwordPKCS12}, Me.CancelarCFDIOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs once for each CancelarCFDIAsync call, through the delegate stored in
        ''' CancelarCFDIOperationCompleted, and never for calls made through the blocking
        ''' CancelarCFDI.
        ''' </summary>
        Private Sub OnCancelarCFDIOperationCompleted(ByVal arg As Object)
            If (Not (Me.CancelarCFDICompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event args keep the whole Results array, and element zero is read only
                ' later, when a handler asks for Result.
                RaiseEvent CancelarCFDICompleted(Me, New CancelarCFDICompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.appfacturainteligente.com/WS-FI/ConfirmarRecepcion", RequestNamespace:="https://www.appfacturainteligente.com/WS-FI", ResponseNamespace:="https://www.appfacturainteligente.com/WS-FI", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConfirmarRecepcion(ByVal Usuario As String, ByVal Password As String, ByVal UUID As String) As String()
            ' In wrapped literal style each argument becomes an XML element named after its
            ' parameter. These names are therefore part of the request format, including Usuario
            ' and UUID capitalised as here, unlike usuario in the Timbrar methods. Renaming a
            ' parameter changes the XML sent.
            Dim results() As Object = Me.Invoke("ConfirmarRecepcion", New Object() {Usuario, Password, UUID})
            ' If element zero holds something other than a string array, this CType throws
            ' InvalidCastException. It does not return Nothing in that case.
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub ConfirmarRecepcionAsync(ByVal Usuario As String, ByVal Password As String, ByVal UUID As String)
            Me.ConfirmarRecepcionAsync(Usuario, Password, UUID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ConfirmarRecepcionAsync(ByVal Usuario As String, ByVal Password As String, ByVal UUID As String, ByVal userState As Object)
            If (Me.ConfirmarRecepcionOperationCompleted Is Nothing) Then
                Me.ConfirmarRecepcionOperationCompleted = AddressOf Me.OnConfirmarRecepcionOperationCompleted
            End If
            ' Same three values, in the same order, as in the blocking ConfirmarRecepcion, with
            ' UUID last in both.
            Me.InvokeAsync("ConfirmarRecepcion", New Object() {Usuario, Password, UUID}, Me.ConfirmarRecepcionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Never called directly. It is reached only through ConfirmarRecepcionOperationCompleted,
        ''' which the four-argument ConfirmarRecepcionAsync fills in on its first use.
        ''' </summary>
        Private Sub OnConfirmarRecepcionOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConfirmarRecepcionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConfirmarRecepcionCompleted(Me, New ConfirmarRecepcionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.appfacturainteligente.com/WS-FI/ObtenerXML", RequestNamespace:="https://www.appfacturainteligente.com/WS-FI", ResponseNamespace:="https://www.appfacturainteligente.com/WS-FI", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ObtenerXML(ByVal Usuario As String, ByVal Password As String, ByVal UUID As String, ByVal RFCEmisor As String) As String()
            ' ObtenerXML, ObtenerAcuseEnvio and ObtenerAcuseCancelacion send the same four
            ' arguments in the same order and differ only in the operation name.
            Dim results() As Object = Me.Invoke("ObtenerXML", New Object() {Usuario, Password, UUID, RFCEmisor})
            ' Despite the operation name, the result is typed String() like every other operation
            ' here, not as an XML type.
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub ObtenerXMLAsync(ByVal Usuario As String, ByVal Password As String, ByVal UUID As String, ByVal RFCEmisor As String)
            Me.ObtenerXMLAsync(Usuario, Password, UUID, RFCEmisor, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ObtenerXMLAsync(ByVal Usuario As String, ByVal Password As String, ByVal UUID As String, ByVal RFCEmisor As String, ByVal userState As Object)
            If (Me.ObtenerXMLOperationCompleted Is Nothing) Then
                Me.ObtenerXMLOperationCompleted = AddressOf Me.OnObtenerXMLOperationCompleted
            End If
            ' UUID comes before RFCEmisor here, exactly as in the blocking ObtenerXML. Both values
            ' are strings, so a swap would only show up in the service's answer.
            Me.InvokeAsync("ObtenerXML", New Object() {Usuario, Password, UUID, RFCEmisor}, Me.ObtenerXMLOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' A handler must be attached to ObtenerXMLCompleted by the time the response arrives.
        ''' Attaching it before calling ObtenerXMLAsync is the plain way to make sure of that.
        ''' </summary>
        Private Sub OnObtenerXMLOperationCompleted(ByVal arg As Object)
            If (Not (Me.ObtenerXMLCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ObtenerXMLCompleted(Me, New ObtenerXMLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.appfacturainteligente.com/WS-FI/ObtenerAcuseEnvio", RequestNamespace:="https://www.appfacturainteligente.com/WS-FI", ResponseNamespace:="https://www.appfacturainteligente.com/WS-FI", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ObtenerAcuseEnvio(ByVal Usuario As String, ByVal Password As String, ByVal UUID As String, ByVal RFCEmisor As String) As String()
            ' Same request shape as ObtenerXML. Only the operation string and the SOAP action on
            ' the attribute above differ, and both must name ObtenerAcuseEnvio.
            Dim results() As Object = Me.Invoke("ObtenerAcuseEnvio", New Object() {Usuario, Password, UUID, RFCEmisor})
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub ObtenerAcuseEnvioAsync(ByVal Usuario As String, ByVal Password As String, ByVal UUID As String, ByVal RFCEmisor As String)
            Me.ObtenerAcuseEnvioAsync(Usuario, Password, UUID, RFCEmisor, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ObtenerAcuseEnvioAsync(ByVal Usuario As String, ByVal Password As String, ByVal UUID As String, ByVal RFCEmisor As String, ByVal userState As Object)
            If (Me.ObtenerAcuseEnvioOperationCompleted Is Nothing) Then
                Me.ObtenerAcuseEnvioOperationCompleted = AddressOf Me.OnObtenerAcuseEnvioOperationCompleted
            End If
            ' The array literal here and the one in the blocking ObtenerAcuseEnvio must be kept in
            ' step by hand.
            Me.InvokeAsync("ObtenerAcuseEnvio", New Object() {Usuario, Password, UUID, RFCEmisor}, Me.ObtenerAcuseEnvioOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Follows the same route as the other completion methods, ending in
        ''' ObtenerAcuseEnvioCompleted with its own event args type.
        ''' </summary>
        Private Sub OnObtenerAcuseEnvioOperationCompleted(ByVal arg As Object)
            If (Not (Me.ObtenerAcuseEnvioCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ObtenerAcuseEnvioCompleted(Me, New ObtenerAcuseEnvioCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.appfacturainteligente.com/WS-FI/ObtenerAcuseCancelacion", RequestNamespace:="https://www.appfacturainteligente.com/WS-FI", ResponseNamespace:="https://www.appfacturainteligente.com/WS-FI", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ObtenerAcuseCancelacion(ByVal Usuario As String, ByVal Password As String, ByVal UUID As String, ByVal RFCEmisor As String) As String()
            ' The third of the three UUID-plus-RFCEmisor operations. It reaches the service as a
            ' separate SOAP action, even though its arguments match ObtenerXML's.
            Dim results() As Object = Me.Invoke("ObtenerAcuseCancelacion", New Object() {Usuario, Password, UUID, RFCEmisor})
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub ObtenerAcuseCancelacionAsync(ByVal Usuario As String, ByVal Password As String, ByVal UUID As String, ByVal RFCEmisor As String)
            Me.ObtenerAcuseCancelacionAsync(Usuario, Password, UUID, RFCEmisor, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ObtenerAcuseCancelacionAsync(ByVal Usuario As String, ByVal Password As String, ByVal UUID As String, ByVal RFCEmisor As String, ByVal userState As Object)
            If (Me.ObtenerAcuseCancelacionOperationCompleted Is Nothing) Then
                Me.ObtenerAcuseCancelacionOperationCompleted = AddressOf Me.OnObtenerAcuseCancelacionOperationCompleted
            End If
            ' A cancel of this call through CancelAsync still raises
            ' ObtenerAcuseCancelacionCompleted, with Cancelled set and no usable Result.
            Me.InvokeAsync("ObtenerAcuseCancelacion", New Object() {Usuario, Password, UUID, RFCEmisor}, Me.ObtenerAcuseCancelacionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Wraps the base class's completion data in ObtenerAcuseCancelacionCompletedEventArgs, so
        ''' handlers get a Result typed as String() instead of an Object array.
        ''' </summary>
        Private Sub OnObtenerAcuseCancelacionOperationCompleted(ByVal arg As Object)
            If (Not (Me.ObtenerAcuseCancelacionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ObtenerAcuseCancelacionCompleted(Me, New ObtenerAcuseCancelacionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.appfacturainteligente.com/WS-FI/CambiarPassword", RequestNamespace:="https://www.appfacturainteligente.com/WS-FI", ResponseNamespace:="https://www.appfacturainteligente.com/WS-FI", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CambiarPassword(ByVal Usuario As String, ByVal passwordActual As String, ByVal passwordNuevo As String) As String()
            ' The second and third arguments are the current and the new password, in that order,
            ' and both are plain strings, so a swap would still compile.
            Dim results() As Object = Me.Invoke("CambiarPassword", New Object() {Usuario, passwordActual, passwordNuevo})
            ' A SOAP fault surfaces as an exception here. Any failure the service reports inside a
            ' normal response arrives in the array instead, and this method does not inspect it.
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub CambiarPasswordAsync(ByVal Usuario As String, ByVal passwordActual As String, ByVal passwordNuevo As String)
            Me.CambiarPasswordAsync(Usuario, passwordActual, passwordNuevo, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub CambiarPasswordAsync(ByVal Usuario As String, ByVal passwordActual As String, ByVal passwordNuevo As String, ByVal userState As Object)
            If (Me.CambiarPasswordOperationCompleted Is Nothing) Then
                Me.CambiarPasswordOperationCompleted = AddressOf Me.OnCambiarPasswordOperationCompleted
            End If
            ' Same argument order as the blocking CambiarPassword: current password second, new
            ' password third.
            Me.InvokeAsync("CambiarPassword", New Object() {Usuario, passwordActual, passwordNuevo}, Me.CambiarPasswordOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises CambiarPasswordCompleted only when a handler is attached; otherwise the outcome
        ''' of the change is not reported anywhere.
        ''' </summary>
        Private Sub OnCambiarPasswordOperationCompleted(ByVal arg As Object)
            If (Not (Me.CambiarPasswordCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CambiarPasswordCompleted(Me, New CambiarPasswordCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.appfacturainteligente.com/WS-FI/ConsultarComplementoTimbre", RequestNamespace:="https://www.appfacturainteligente.com/WS-FI", ResponseNamespace:="https://www.appfacturainteligente.com/WS-FI", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarComplementoTimbre(ByVal Usuario As String, ByVal Password As String, ByVal UUID As String) As String()
            ' ConfirmarRecepcion, ConsultarComplementoTimbre and ConsultarEstadoComprobante
            ' identify the invoice by UUID alone, with no issuer RFC.
            Dim results() As Object = Me.Invoke("ConsultarComplementoTimbre", New Object() {Usuario, Password, UUID})
            ' Like every blocking call here, this holds the calling thread for the whole round
            ' trip, bounded by the Timeout property inherited from the base class.
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub ConsultarComplementoTimbreAsync(ByVal Usuario As String, ByVal Password As String, ByVal UUID As String)
            Me.ConsultarComplementoTimbreAsync(Usuario, Password, UUID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ConsultarComplementoTimbreAsync(ByVal Usuario As String, ByVal Password As String, ByVal UUID As String, ByVal userState As Object)
            If (Me.ConsultarComplementoTimbreOperationCompleted Is Nothing) Then
                Me.ConsultarComplementoTimbreOperationCompleted = AddressOf Me.OnConsultarComplementoTimbreOperationCompleted
            End If
            ' Three values in the same order as the blocking ConsultarComplementoTimbre, with UUID
            ' last.
            Me.InvokeAsync("ConsultarComplementoTimbre", New Object() {Usuario, Password, UUID}, Me.ConsultarComplementoTimbreOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Delivers ConsultarComplementoTimbreCompleted on the context captured when
        ''' ConsultarComplementoTimbreAsync was called, not on a worker thread of its own choosing.
        ''' </summary>
        Private Sub OnConsultarComplementoTimbreOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultarComplementoTimbreCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarComplementoTimbreCompleted(Me, New ConsultarComplementoTimbreCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.appfacturainteligente.com/WS-FI/ConsultarTimbrePorReferencia", RequestNamespace:="https://www.appfacturainteligente.com/WS-FI", ResponseNamespace:="https://www.appfacturainteligente.com/WS-FI", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarTimbrePorReferencia(ByVal Usuario As String, ByVal Password As String, ByVal RFCEmisor As String, ByVal Referencia As String) As String()
            ' ConsultarTimbrePorReferencia and GeneraCBB send the same four arguments, with
            ' RFCEmisor before Referencia, whereas TimbrarCFD takes referencia in last position
            ' after the XML.
            Dim results() As Object = Me.Invoke("ConsultarTimbrePorReferencia", New Object() {Usuario, Password, RFCEmisor, Referencia})
            ' Referencia is the lookup key here, so this operation finds an invoice without a
            ' UUID. The value must be the one the caller sent earlier as TimbrarCFD's last
            ' argument, as the service matches it.
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub ConsultarTimbrePorReferenciaAsync(ByVal Usuario As String, ByVal Password As String, ByVal RFCEmisor As String, ByVal Referencia As String)
            Me.ConsultarTimbrePorReferenciaAsync(Usuario, Password, RFCEmisor, Referencia, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ConsultarTimbrePorReferenciaAsync(ByVal Usuario As String, ByVal Password As String, ByVal RFCEmisor As String, ByVal Referencia As String, ByVal userState As Object)
            If (Me.ConsultarTimbrePorReferenciaOperationCompleted Is Nothing) Then
                Me.ConsultarTimbrePorReferenciaOperationCompleted = AddressOf Me.OnConsultarTimbrePorReferenciaOperationCompleted
            End If
            ' RFCEmisor before Referencia, as in the blocking ConsultarTimbrePorReferencia. Both
            ' are strings, so a swap would still compile.
            Me.InvokeAsync("ConsultarTimbrePorReferencia", New Object() {Usuario, Password, RFCEmisor, Referencia}, Me.ConsultarTimbrePorReferenciaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Routes this operation's response to ConsultarTimbrePorReferenciaCompleted. The Results
        ''' array is passed on untouched, and element zero is read only through Result.
        ''' </summary>
        Private Sub OnConsultarTimbrePorReferenciaOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultarTimbrePorReferenciaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarTimbrePorReferenciaCompleted(Me, New ConsultarTimbrePorReferenciaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.appfacturainteligente.com/WS-FI/ConsultarEstadoComprobante", RequestNamespace:="https://www.appfacturainteligente.com/WS-FI", ResponseNamespace:="https://www.appfacturainteligente.com/WS-FI", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarEstadoComprobante(ByVal Usuario As String, ByVal Password As String, ByVal UUID As String) As String()
            ' Sends the same three values as ConfirmarRecepcion and ConsultarComplementoTimbre;
            ' only the operation string and the SOAP action tell them apart.
            Dim results() As Object = Me.Invoke("ConsultarEstadoComprobante", New Object() {Usuario, Password, UUID})
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub ConsultarEstadoComprobanteAsync(ByVal Usuario As String, ByVal Password As String, ByVal UUID As String)
            Me.ConsultarEstadoComprobanteAsync(Usuario, Password, UUID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ConsultarEstadoComprobanteAsync(ByVal Usuario As String, ByVal Password As String, ByVal UUID As String, ByVal userState As Object)
            If (Me.ConsultarEstadoComprobanteOperationCompleted Is Nothing) Then
                Me.ConsultarEstadoComprobanteOperationCompleted = AddressOf Me.OnConsultarEstadoComprobanteOperationCompleted
            End If
            ' Order matches the blocking ConsultarEstadoComprobante. If the operation gains a
            ' parameter, the attribute, both arrays and all the overload signatures need changing
            ' together.
            Me.InvokeAsync("ConsultarEstadoComprobante", New Object() {Usuario, Password, UUID}, Me.ConsultarEstadoComprobanteOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Reached only through ConsultarEstadoComprobanteOperationCompleted and wraps the outcome
        ''' for ConsultarEstadoComprobanteCompleted.
        ''' </summary>
        Private Sub OnConsultarEstadoComprobanteOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultarEstadoComprobanteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarEstadoComprobanteCompleted(Me, New ConsultarEstadoComprobanteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.appfacturainteligente.com/WS-FI/ConsultarCreditos", RequestNamespace:="https://www.appfacturainteligente.com/WS-FI", ResponseNamespace:="https://www.appfacturainteligente.com/WS-FI", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarCreditos(ByVal Usuario As String, ByVal Password As String) As String()
            ' ConsultarCreditos is the only operation that sends nothing beyond the account user
            ' and password.
            Dim results() As Object = Me.Invoke("ConsultarCreditos", New Object() {Usuario, Password})
            ' The request body holds just two elements, named after the parameters Usuario and
            ' Password, in that order.
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub ConsultarCreditosAsync(ByVal Usuario As String, ByVal Password As String)
            Me.ConsultarCreditosAsync(Usuario, Password, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ConsultarCreditosAsync(ByVal Usuario As String, ByVal Password As String, ByVal userState As Object)
            If (Me.ConsultarCreditosOperationCompleted Is Nothing) Then
                Me.ConsultarCreditosOperationCompleted = AddressOf Me.OnConsultarCreditosOperationCompleted
            End If
            ' The two-element array mirrors the blocking ConsultarCreditos, so the two forms send
            ' identical requests.
            Me.InvokeAsync("ConsultarCreditos", New Object() {Usuario, Password}, Me.ConsultarCreditosOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Like the other completion methods, it skips both the cast and the event args allocation
        ''' when no handler is attached.
        ''' </summary>
        Private Sub OnConsultarCreditosOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultarCreditosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarCreditosCompleted(Me, New ConsultarCreditosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.appfacturainteligente.com/WS-FI/GeneraCBB", RequestNamespace:="https://www.appfacturainteligente.com/WS-FI", ResponseNamespace:="https://www.appfacturainteligente.com/WS-FI", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GeneraCBB(ByVal Usuario As String, ByVal Password As String, ByVal RFCEmisor As String, ByVal Referencia As String) As String()
            ' Same argument list and order as ConsultarTimbrePorReferencia. Only the operation
            ' string and the SOAP action select which service operation runs.
            Dim results() As Object = Me.Invoke("GeneraCBB", New Object() {Usuario, Password, RFCEmisor, Referencia})
            ' Returns String() like the others, so whatever the service sends back for this
            ' operation reaches the caller as strings in that array.
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub GeneraCBBAsync(ByVal Usuario As String, ByVal Password As String, ByVal RFCEmisor As String, ByVal Referencia As String)
            Me.GeneraCBBAsync(Usuario, Password, RFCEmisor, Referencia, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GeneraCBBAsync(ByVal Usuario As String, ByVal Password As String, ByVal RFCEmisor As String, ByVal Referencia As String, ByVal userState As Object)
            If (Me.GeneraCBBOperationCompleted Is Nothing) Then
                Me.GeneraCBBOperationCompleted = AddressOf Me.OnGeneraCBBOperationCompleted
            End If
            ' Four values in the same order as the blocking GeneraCBB, with RFCEmisor third and
            ' Referencia fourth.
            Me.InvokeAsync("GeneraCBB", New Object() {Usuario, Password, RFCEmisor, Referencia}, Me.GeneraCBBOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The last completion method. It raises GeneraCBBCompleted with
        ''' GeneraCBBCompletedEventArgs built from the base class's completion data.
        ''' </summary>
        Private Sub OnGeneraCBBOperationCompleted(ByVal arg As Object)
            If (Not (Me.GeneraCBBCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GeneraCBBCompleted(Me, New GeneraCBBCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Forwards to the base class, which cancels the pending call that was started with
            ' this same userState object. The matching Completed event then reports Cancelled.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an address points at a development server on this machine. Only the
        ''' constructor and the Url setter use it.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A missing address is treated as remote, so no credentials are switched on and no Uri
            ' is built.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' This check has to come before New Uri, because the Uri constructor throws
                ' ArgumentNullException when given Nothing.
                Return false
            End If
            ' New Uri throws UriFormatException for a relative or malformed address. The
            ' constructor runs this on the settings value, so such a setting makes construction
            ' fail.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                ' True means an unprivileged port on the host named localhost. This is the only
                ' case in which the constructor switches default credentials on.
                Return true
            End If
            ' Any other host, or localhost on a port below 1024, counts as remote.
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub TimbrarCFDIPruebaCompletedEventHandler(ByVal sender As Object, ByVal e As TimbrarCFDIPruebaCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class TimbrarCFDIPruebaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the whole Results array passed in by OnTimbrarCFDIPruebaOperationCompleted. Only
        ''' element zero is ever read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly can build these args. Handlers in other assemblies
        ''' receive them but cannot create them.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base class stores the error, the cancelled flag and the state object, and
            ' exposes them as Error, Cancelled and UserState.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                ' RaiseExceptionIfNecessary throws a TargetInvocationException wrapping Error when
                ' Error is set, and an InvalidOperationException when the call was cancelled.
                ' Result therefore yields a value only for a call that succeeded.
                Me.RaiseExceptionIfNecessary
                ' This is the same element zero that the blocking TimbrarCFDIPrueba returns, so
                ' both paths give callers the same array shape.
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub TimbrarCFDCompletedEventHandler(ByVal sender As Object, ByVal e As TimbrarCFDCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class TimbrarCFDCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                ' The check repeats on every read. A handler that catches the exception and reads
                ' Result again gets the exception again.
                Me.RaiseExceptionIfNecessary
                ' Repeated reads return the same array object, because results is assigned only in
                ' the constructor.
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub CancelarCFDICompletedEventHandler(ByVal sender As Object, ByVal e As CancelarCFDICompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class CancelarCFDICompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' The constructor is the only place that sets results, and Result has no setter, so these
        ''' args do not change once they are raised.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                ' For CancelarCFDI this one array stands for the whole request, covering every
                ' entry of listaCFDI that was sent.
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub ConfirmarRecepcionCompletedEventHandler(ByVal sender As Object, ByVal e As ConfirmarRecepcionCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ConfirmarRecepcionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' Visual Basic requires the base constructor call to come first, so the base values
            ' are set before results is stored.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                ' The class carries DebuggerStepThrough, so stepping into Result in the debugger
                ' passes over this getter.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub ObtenerXMLCompletedEventHandler(ByVal sender As Object, ByVal e As ObtenerXMLCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ObtenerXMLCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Only OnObtenerXMLOperationCompleted creates these, handing over the Results array just
        ''' as InvokeCompletedEventArgs supplied it.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                ' There is no conversion between the two paths: this is the same String() that the
                ' blocking ObtenerXML returns.
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub ObtenerAcuseEnvioCompletedEventHandler(ByVal sender As Object, ByVal e As ObtenerAcuseEnvioCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ObtenerAcuseEnvioCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                ' When Error is set, that error is what a handler gets here, even if Cancelled is
                ' also true, because the base class tests Error before Cancelled.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub ObtenerAcuseCancelacionCompletedEventHandler(ByVal sender As Object, ByVal e As ObtenerAcuseCancelacionCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ObtenerAcuseCancelacionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                ' Result is read-only and exposes only element zero. Any other elements of results
                ' stay out of reach of handlers.
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub CambiarPasswordCompletedEventHandler(ByVal sender As Object, ByVal e As CambiarPasswordCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class CambiarPasswordCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                ' Only Result runs this check. UserState stays readable, so a handler can tell
                ' which call finished even when the call failed.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub ConsultarComplementoTimbreCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarComplementoTimbreCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ConsultarComplementoTimbreCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                ' For a call that failed, Error may be a SoapException from a service fault or a
                ' WebException from the transport. Either one ends up wrapped by this check.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub ConsultarTimbrePorReferenciaCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarTimbrePorReferenciaCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ConsultarTimbrePorReferenciaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                ' The handler receives the same String() shape that the blocking
                ' ConsultarTimbrePorReferencia returns.
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub ConsultarEstadoComprobanteCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarEstadoComprobanteCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ConsultarEstadoComprobanteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                ' A cancelled ConsultarEstadoComprobante call throws here instead of returning
                ' Nothing, so a handler must test Cancelled before it reads Result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub ConsultarCreditosCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarCreditosCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ConsultarCreditosCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                ' Same guard as every other Result getter in this namespace. No args class here
                ' returns a value after a failed call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub GeneraCBBCompletedEventHandler(ByVal sender As Object, ByVal e As GeneraCBBCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GeneraCBBCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                ' Element zero cast to String(). If the service sent no array, Result returns
                ' Nothing, not an empty array.
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
End Namespace
