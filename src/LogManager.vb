Imports System.IO

Namespace Global.Log.Service.Contract.Constants

    Public Enum LogMessageType
        Info
        [Error]
    End Enum

End Namespace

Namespace Global.Log.Service.Manager

    ''' <summary>
    ''' The library's log: one file, TelsaTo.log, in the caller's startup folder. Each Write
    ''' appends one line with the date, the time, the type and the message.
    ''' </summary>
    Public NotInheritable Class LogManager

        Private Shared ReadOnly _instance As New LogManager()

        Public Shared ReadOnly Property Instance() As LogManager
            Get
                Return _instance
            End Get
        End Property

        Public Sub Write(ByVal mensaje As String, ByVal tipo As Global.Log.Service.Contract.Constants.LogMessageType)
            Dim ruta = Path.Combine(System.Windows.Forms.Application.StartupPath, "TelsaTo.log")
            SyncLock Me
                ' A log that can't be written must not turn the caller's result into an error.
                Try
                    File.AppendAllText(ruta, Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & tipo.ToString() & " " & mensaje & vbCrLf)
                Catch ex As IOException
                End Try
            End SyncLock
        End Sub

    End Class

End Namespace
