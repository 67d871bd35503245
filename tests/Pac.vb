Imports System.IO
Imports Xunit

''' <summary>
''' Starts the stand-in PAC service of stubs/PacService at the addresses of RutasPac.xml and of
''' the FI_TFD setting for the tests of the "Pac" collection, and stops it after them.
''' </summary>
Public Class Pac
    Implements IDisposable

    Public Const Usuario As String = "demo", Password As String = "secreto"
    Public Shared ReadOnly Carpeta As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly servicio As New PacService.Servicio({Usuario & ":" & Password & ":100", "cambio:vieja:0"})

    Public Sub New()
        servicio.Iniciar("http://localhost:8733/")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        servicio.Detener()
    End Sub

    ''' <summary>A new folder holding a copy of the test data.</summary>
    Public Shared Function Datos() As String
        Dim carpetaDatos = Path.Combine(Path.GetTempPath(), "telsato-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(carpetaDatos)
        For Each archivo In Directory.GetFiles(Path.Combine(Carpeta, "data"))
            File.Copy(archivo, Path.Combine(carpetaDatos, Path.GetFileName(archivo)))
        Next
        Return carpetaDatos
    End Function

    ''' <summary>The UUID of the TimbreFiscalDigital in a stamped XML.</summary>
    Public Shared Function Uuid(ByVal xml As String) As String
        Dim doc As New Xml.XmlDocument()
        doc.LoadXml(xml)
        Return doc.GetElementsByTagName("tfd:TimbreFiscalDigital")(0).Attributes("UUID").Value
    End Function
End Class

<CollectionDefinition("Pac")>
Public Class ColeccionPac
    Implements ICollectionFixture(Of Pac)
End Class
