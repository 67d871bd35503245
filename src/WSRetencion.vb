Option Strict Off
Option Explicit On

''' <summary>
''' Client of the PAC's retention service. TimbrarRetencionTest stamps in test and TimbrarRetencion
''' in production; a response without CodigoRespuesta is a stamp.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="WSRetencionSoap", [Namespace]:=ContratoPac.Retencion)>  _
Public Class WSRetencion
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    Public Sub New(ByVal url As String)
        MyBase.New
        ' One client serves both test and production stamping: each method has its own SOAPAction,
        ' while this Url picks the service they are posted to.
        Me.Url = url
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute(ContratoPac.Retencion & "TimbrarRetencionTest", RequestNamespace:=ContratoPac.Retencion, ResponseNamespace:=ContratoPac.Retencion, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function TimbrarRetencionTest(ByVal usuario As String, ByVal password As String, ByVal cadenaXML As String, ByVal referencia As String) As RespuestaRetencion
        ' Same parameters and response as TimbrarRetencion; only the SOAPAction and wrapper
        ' element name differ.
        Dim results() As Object = Me.Invoke("TimbrarRetencionTest", New Object() {usuario, password, cadenaXML, referencia})
        Return CType(results(0),RespuestaRetencion)
    End Function

    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute(ContratoPac.Retencion & "TimbrarRetencion", RequestNamespace:=ContratoPac.Retencion, ResponseNamespace:=ContratoPac.Retencion, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function TimbrarRetencion(ByVal usuario As String, ByVal password As String, ByVal cadenaXML As String, ByVal referencia As String) As RespuestaRetencion
        Dim results() As Object = Me.Invoke("TimbrarRetencion", New Object() {usuario, password, cadenaXML, referencia})
        Return CType(results(0),RespuestaRetencion)
    End Function
End Class

'''<remarks/>
<System.Xml.Serialization.XmlTypeAttribute([Namespace]:=ContratoPac.Retencion)>  _
Partial Public Class RespuestaRetencion
    ''' <summary>
    ''' String rather than Integer, so an answer without the element reads as Nothing; an Integer
    ''' would read 0 when it is absent, the same as a code of 0.
    ''' </summary>
    Public Property CodigoRespuesta As String
    Public Property MensajeError As String
    ''' <summary>
    ''' Holds the stamped retention; Nothing when the answer has no XMLResultado.
    ''' </summary>
    Public Property XMLResultado As String
End Class
