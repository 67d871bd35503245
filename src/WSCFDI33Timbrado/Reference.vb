Option Strict Off
Option Explicit On

Namespace WSCFDI33Timbrado
    
    ''' <summary>
    ''' Client of the PAC's CFDI service for the newer cancellation, which sends each UUID with its
    ''' receptor, total, motive and substitute folio. The caller sets Url.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="soapHttpEndpoint", [Namespace]:=ContratoPac.CFDI)>  _
    Public Class soapHttpEndpoint
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Nothing sets Url here, so the caller has to assign it before the first call.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute(ContratoPac.CFDI & "CancelarCFDI", RequestNamespace:=ContratoPac.CFDI, ResponseNamespace:=ContratoPac.CFDI, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CancelarCFDI(ByVal usuario As String, ByVal password As String, ByVal rfcEmisor As String, ByVal lista() As DetalleCFDICancelacion, ByVal certificadoPKCS12_Base64 As String, ByVal passwordPKCS12 As String) As RespuestaCancelacion
            ' Each DetalleCFDICancelacion goes out as an element with its UUID, RFCReceptor,
            ' Motivo and FolioSustitucion children, and Total only when TotalSpecified is True; a
            ' string property left Nothing is left out of the request.
            Dim results() As Object = Me.Invoke("CancelarCFDI", New Object() {usuario, password, rfcEmisor, lista, certificadoPKCS12_Base64, passwordPKCS12})
            Return CType(results(0),RespuestaCancelacion)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute(ContratoPac.CFDI & "ObtenerAcuseCancelacion", RequestNamespace:=ContratoPac.CFDI, ResponseNamespace:=ContratoPac.CFDI, Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ObtenerAcuseCancelacion(ByVal usuario As String, ByVal password As String, ByVal uuid As String) As RespuestaTFD33
            ' The acuse comes back in XMLResultado of this namespace's RespuestaTFD33.
            Dim results() As Object = Me.Invoke("ObtenerAcuseCancelacion", New Object() {usuario, password, uuid})
            Return CType(results(0),RespuestaTFD33)
        End Function
    End Class
    
    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:=ContratoPac.CFDI)>  _
    Partial Public Class DetalleCFDICancelacion
        Public Property UUID As String
        Public Property RFCReceptor As String
        ''' <summary>
        ''' Total is a value type and can't be Nothing; XmlSerializer writes it only when
        ''' TotalSpecified is True, so a Total set without the flag is not sent at all, and the
        ''' PacService in this document then skips its total check for that UUID.
        ''' </summary>
        Public Property Total As Decimal
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property TotalSpecified As Boolean
        Public Property Motivo As String
        Public Property FolioSustitucion As String
    End Class
    
    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:=ContratoPac.CFDI)>  _
    Partial Public Class RespuestaCancelacion
        Public Property OperacionExitosa As Boolean
        Public Property DetallesCancelacion As DetalleCancelacion()
        Public Property XMLAcuse As String
        Public Property MensajeError As String
        Public Property MensajeErrorDetallado As String
    End Class
    
    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:=ContratoPac.CFDI)>  _
    Partial Public Class DetalleCancelacion
        Public Property CodigoResultado As String
        Public Property MensajeResultado As String
        Public Property UUID As String
        ''' <summary>
        ''' Only this namespace's DetalleCancelacion reads EsCancelable; the WSCFDI33 and
        ''' WSCFDI33Prod types have no such property, so the element is skipped there.
        ''' </summary>
        Public Property EsCancelable As String
    End Class
    
    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:=ContratoPac.CFDI)>  _
    Partial Public Class RespuestaTFD33
        ''' <summary>
        ''' Unlike the other RespuestaTFD33 types, this one has no CodigoRespuesta, so a code in the
        ''' answer is dropped when it is read.
        ''' </summary>
        Public Property MensajeError As String
        Public Property MensajeErrorDetallado As String
        Public Property XMLResultado As String
    End Class
End Namespace
