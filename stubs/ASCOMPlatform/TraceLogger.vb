' Stand-in for the ASCOM Platform's TraceLogger. While Enabled, each message is written to the log
' file ASCOM.<type>.<date.time>.txt in the folder that ASCOM_LOG_DIR names, else ~/.ascom/Logs;
' while not enabled, nothing is written.

Namespace ASCOM.Utilities
    Public Class TraceLogger
        Implements IDisposable

        Private ReadOnly logFileName As String
        Private ReadOnly logFileType As String
        Private writer As StreamWriter

        Public Property Enabled As Boolean

        Public Sub New(ByVal LogFileName As String, ByVal LogFileType As String)
            Me.logFileName = LogFileName
            Me.logFileType = LogFileType
        End Sub

        Public Sub LogMessage(ByVal Identifier As String, ByVal Message As String)
            WriteLine($"{DateTime.Now:HH:mm:ss.fff} {Identifier,-30} {Message}")
        End Sub

        ''' <summary>
        ''' Like LogMessage in this stub, it writes the message unchanged; the ASCOM Platform's
        ''' LogMessage instead shows control characters in readable form, and only LogMessageCrLf
        ''' keeps line breaks.
        ''' </summary>
        Public Sub LogMessageCrLf(ByVal Identifier As String, ByVal Message As String)
            LogMessage(Identifier, Message)
        End Sub

        Public Sub BlankLine()
            WriteLine("")
        End Sub

        Private Sub WriteLine(ByVal line As String)
            If Not Enabled Then Return
            SyncLock Me
                If writer Is Nothing Then
                    Dim folder = FolderFromSetting("ASCOM_LOG_DIR", "Logs")
                    Directory.CreateDirectory(folder)
                    Dim name = If(logFileName <> "", logFileName, $"ASCOM.{logFileType}.{DateTime.Now:yyyyMMdd.HHmmss.fff}.txt")
                    writer = New StreamWriter(New FileStream(Path.Combine(folder, name), FileMode.Append, FileAccess.Write, FileShare.ReadWrite)) With {.AutoFlush = True}
                End If
                writer.WriteLine(line)
            End SyncLock
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock Me
                writer?.Dispose()
                writer = Nothing
            End SyncLock
        End Sub
    End Class
End Namespace
