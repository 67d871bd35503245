' Stand-in for the commercial FirmaSAT library, which no registry serves: only the members that
' TelsaTo calls, written from its callers. It reads XML files with System.Xml.
Imports System.IO
Imports System.Text
Imports System.Xml

Namespace FirmaSAT

    Public Class Sat

        ''' <summary>
        ''' The value of attributeName on the first element whose qualified name is elementName,
        ''' or an empty string when the file, the element or the attribute is missing.
        ''' </summary>
        Public Shared Function GetXmlAttribute(ByVal xmlFile As String, ByVal attributeName As String, ByVal elementName As String) As String
            Dim doc = Cargar(xmlFile)
            If doc Is Nothing Then Return ""
            For Each elemento As XmlElement In doc.GetElementsByTagName(elementName)
                Return elemento.GetAttribute(attributeName)
            Next
            Return ""
        End Function

        ''' <summary>
        ''' The attribute values of every element, in document order, joined by pipes and
        ''' framed by double pipes, as "||4.0|A|100.00||". The seal, the certificate and the
        ''' namespace declarations are left out. An empty string when the file can't be read.
        ''' </summary>
        Public Shared Function MakePipeStringFromXml(ByVal xmlFile As String) As String
            Dim doc = Cargar(xmlFile)
            If doc Is Nothing Then Return ""
            Dim cadena As New StringBuilder("|")
            For Each elemento As XmlElement In doc.GetElementsByTagName("*")
                For Each atributo As XmlAttribute In elemento.Attributes
                    If atributo.Prefix = "xmlns" OrElse atributo.Name = "xmlns" OrElse atributo.Prefix = "xsi" Then Continue For
                    If atributo.Name = "Sello" OrElse atributo.Name = "Certificado" Then Continue For
                    cadena.Append("|").Append(atributo.Value.Trim())
                Next
            Next
            Return cadena.Append("||").ToString()
        End Function

        Private Shared Function Cargar(ByVal xmlFile As String) As XmlDocument
            If String.IsNullOrEmpty(xmlFile) OrElse Not File.Exists(xmlFile) Then Return Nothing
            Try
                Dim doc As New XmlDocument()
                doc.Load(xmlFile)
                Return doc
            Catch ex As XmlException
                Return Nothing
            End Try
        End Function

    End Class

End Namespace
