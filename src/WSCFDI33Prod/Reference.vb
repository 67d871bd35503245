Option Strict Off
Option Explicit On

Namespace WSCFDI33Prod
    
    ''' <summary>
    ''' Client of the PAC's CFDI service at its production address, with the same operations as WSCFDI33.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="soapHttpEndpointHttps", [Namespace]:=ContratoPac.CFDI)>  _
    Public Class soapHttpEndpointHttps
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Unlike the WSCFDI33Timbrado client, the address is fixed at construction.
        ''' </summary>
        Public Sub New(ByVal url As String)
            MyBase.New
            Me.Url = url
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute(ContratoPac.CFDI & "TimbrarCFDI", RequestNamespace:=ContratoPac.CFDI, ResponseNamespace:=ContratoPac.CFDI, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TimbrarCFDI(ByVal usuario As String, ByVal password As String, ByVal cadenaXML As String, ByVal referencia As String) As RespuestaTFD33
            ' Action, wrapper element and parameter names are the same as in WSCFDI33.TimbrarCFDI,
            ' so both clients send identical messages and only the Url they post to differs.
            Dim results() As Object = Me.Invoke("TimbrarCFDI", New Object() {usuario, password, cadenaXML, referencia})
            Return CType(results(0),RespuestaTFD33)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute(ContratoPac.CFDI & "CancelarCFDI", RequestNamespace:=ContratoPac.CFDI, ResponseNamespace:=ContratoPac.CFDI, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CancelarCFDI(ByVal usuario As String, ByVal password As String, ByVal rfcEmisor As String, ByVal listaUUID() As String, ByVal certificadoPKCS12_Base64 As String, ByVal passwordPKCS12 As String) As RespuestaCancelacion
            ' Each UUID goes out as a string child of listaUUID, in array order.
            Dim results() As Object = Me.Invoke("CancelarCFDI", New Object() {usuario, password, rfcEmisor, listaUUID, certificadoPKCS12_Base64, passwordPKCS12})
            Return CType(results(0),RespuestaCancelacion)
        End Function
    End Class
    
    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:=ContratoPac.CFDI)>  _
    Partial Public Class RespuestaTFD33
        ''' <summary>
        ''' These response types live in the WSCFDI33Prod namespace, so although they read the same
        ''' XML as the root-namespace RespuestaTFD33 they are different .NET types, and a result has
        ''' to be copied field by field to be handled as the other.
        ''' </summary>
        Public Property CodigoRespuesta As Integer
        Public Property MensajeError As String
        Public Property XMLResultado As String
    End Class
    
    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:=ContratoPac.CFDI)>  _
    Partial Public Class RespuestaCancelacion
        ''' <summary>
        ''' An answer without OperacionExitosa reads as False.
        ''' </summary>
        Public Property OperacionExitosa As Boolean
        ''' <summary>
        ''' One item per DetalleCancelacion child of the DetallesCancelacion element; Nothing when
        ''' that element is absent.
        ''' </summary>
        Public Property DetallesCancelacion As DetalleCancelacion()
        Public Property XMLAcuse As String
        Public Property MensajeError As String
        Public Property MensajeErrorDetallado As String
    End Class
    
    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:=ContratoPac.CFDI)>  _
    Partial Public Class DetalleCancelacion
        ''' <summary>
        ''' Read as text, so a code keeps the form the service writes, as "201".
        ''' </summary>
        Public Property CodigoResultado As String
        Public Property MensajeResultado As String
        Public Property UUID As String
    End Class
End Namespace
