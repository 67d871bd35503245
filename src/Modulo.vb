Imports System.IO
Imports System.Xml

Namespace Modulo

    Public Class Modulo

        ''' <summary>
        ''' Fills FI's fields from the parameter string, "NAME=value" pairs separated by "|", where
        ''' NAME is the field's name without its leading "m", in any case. An absent name leaves
        ''' its field empty (False, 0). Booleans take 1/0 or True/False; UuidArray is a
        ''' comma-separated list. Ack, CodigoError and DescripcionError start empty.
        ''' </summary>
        Public Sub inicializaVariables(ByVal CadenaCFDI As String, ByRef CFDSDK As Boolean, ByRef IDsesion As String, ByRef Accion As String, ByRef User As String, ByRef pwd As String, ByRef RutaCer As String, ByRef RutaKey As String, ByRef PwdKey As String, ByRef PwdPfx As String, ByRef Rfc As String, ByRef Fecha As String, ByRef Uuid As String, ByRef RutaArchivo As String, ByRef ModoPruebas As Boolean, ByRef Ack As String, ByRef CodigoError As String, ByRef DescripcionError As String, ByRef UuidArray() As String, ByRef Token As String, ByRef Cuenta As String, ByRef RutaArchivoOut As String, ByRef GuardaArchivo As Boolean, ByRef UsarFirmaSat As Boolean, ByRef GuardarLog As Boolean, ByRef RutaArchivoAddenda As String, ByRef RutaXMLCFDI As String, ByRef RfcReceptor As String, ByRef Total As String, ByRef TiempoEspera As Integer, ByRef MotivoCancelacion As String, ByRef UuidSustitucion As String)
            Dim valores As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each par In If(CadenaCFDI, "").Split("|"c)
                Dim igual = par.IndexOf("="c)
                If igual > 0 Then valores(par.Substring(0, igual).Trim()) = par.Substring(igual + 1)
            Next
            Dim Texto = Function(nombre As String) If(valores.ContainsKey(nombre), valores(nombre), "")
            Dim Logico = Function(nombre As String) Texto(nombre) = "1" OrElse String.Equals(Texto(nombre), "True", StringComparison.OrdinalIgnoreCase)

            CFDSDK = Logico("CFDSDK")
            IDsesion = Texto("IDsesion")
            Accion = Texto("Accion")
            User = Texto("User")
            pwd = Texto("pwd")
            RutaCer = Texto("RutaCer")
            RutaKey = Texto("RutaKey")
            PwdKey = Texto("PwdKey")
            PwdPfx = Texto("PwdPfx")
            Rfc = Texto("Rfc")
            Fecha = Texto("Fecha")
            Uuid = Texto("Uuid")
            RutaArchivo = Texto("RutaArchivo")
            ModoPruebas = Logico("ModoPruebas")
            Ack = ""
            CodigoError = ""
            DescripcionError = ""
            UuidArray = If(Texto("UuidArray") = "", New String() {}, Texto("UuidArray").Split(","c))
            Token = Texto("Token")
            Cuenta = Texto("Cuenta")
            RutaArchivoOut = Texto("RutaArchivoOut")
            GuardaArchivo = Logico("GuardaArchivo")
            UsarFirmaSat = Logico("UsarFirmaSat")
            GuardarLog = Logico("GuardarLog")
            RutaArchivoAddenda = Texto("RutaArchivoAddenda")
            RutaXMLCFDI = Texto("RutaXMLCFDI")
            RfcReceptor = Texto("RfcReceptor")
            Total = Texto("Total")
            Integer.TryParse(Texto("TiempoEspera"), TiempoEspera)
            MotivoCancelacion = Texto("MotivoCancelacion")
            UuidSustitucion = Texto("UuidSustitucion")
        End Sub

        ''' <summary>
        ''' Writes the stamped XML over the file it was stamped from. When rutaAddenda names an
        ''' addenda file, that file's root element goes into the document inside the cfdi:Addenda
        ''' element of cfdi:Comprobante; when the file is missing, descripcionError says so and
        ''' the document is saved without it. A write that fails throws.
        ''' </summary>
        Public Sub GuardarCFDIConAddenda(ByVal rutaArchivo As String, ByVal rutaAddenda As String, ByVal xmlTimbrado As String, ByRef descripcionError As String)
            Dim cfdi As New XmlDocument()
            cfdi.LoadXml(xmlTimbrado)
            If rutaAddenda <> "" Then
                If File.Exists(rutaAddenda) Then
                    Dim contenido As New XmlDocument()
                    contenido.Load(rutaAddenda)
                    Dim addenda = cfdi.CreateElement("cfdi", "Addenda", cfdi.DocumentElement.NamespaceURI)
                    addenda.AppendChild(cfdi.ImportNode(contenido.DocumentElement, True))
                    cfdi.DocumentElement.AppendChild(addenda)
                Else
                    descripcionError = "No se encontró el archivo de addenda " & rutaAddenda
                End If
            End If
            File.WriteAllText(rutaArchivo, cfdi.OuterXml)
        End Sub

        ''' <summary>
        ''' Writes texto to ruta. A failure goes into descripcionError.
        ''' </summary>
        Public Sub ConstruirArchivoTexto(ByVal ruta As String, ByVal texto As String, ByRef descripcionError As String)
            Try
                File.WriteAllText(ruta, texto)
            Catch ex As Exception
                descripcionError = ex.Message
            End Try
        End Sub

    End Class

End Namespace
