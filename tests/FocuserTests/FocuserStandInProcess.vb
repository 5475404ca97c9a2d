''' <summary>
''' Puts the focuser stand-in on the COM port that a driver's profile names, through socat as the
''' README does, and keeps the commands that it writes to standard error. The profile, serial
''' and log folders of the whole test run are a temporary folder of its own.
''' </summary>
Public NotInheritable Class FocuserStandInProcess
    Implements IDisposable

    Public Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "focuser-tests-" & Process.GetCurrentProcess().Id)
    Private ReadOnly socat As Process
    Private ReadOnly received As New List(Of String)

    Shared Sub New()
        Environment.SetEnvironmentVariable("ASCOM_SERIAL_DIR", Folder)
        Environment.SetEnvironmentVariable("ASCOM_PROFILE_DIR", Path.Combine(Folder, "Profile"))
        Environment.SetEnvironmentVariable("ASCOM_LOG_DIR", Path.Combine(Folder, "Logs"))
        Directory.CreateDirectory(Folder)
    End Sub

    ''' <summary>Focuser 1 is on COM3 and focuser 2 on COM4; temperature "none" means no sensor.</summary>
    Public Sub New(ByVal progId As String, ByVal temperature As String)
        Dim port = If(progId = "ASCOM.MilaLor.Focuser", 3, 4)
        Dim profile As New Profile With {.DeviceType = "Focuser"}
        profile.WriteValue(progId, "COM Port 1", port.ToString())
        Dim link = Path.Combine(Folder, "COM" & port)
        File.Delete(link)
        Dim standIn = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FocuserStandIn.exe")
        socat = Process.Start(New ProcessStartInfo("socat", $"pty,rawer,link={link},ignoreeof ""EXEC:mono {standIn} {temperature}""") With {
            .UseShellExecute = False, .RedirectStandardError = True})
        AddHandler socat.ErrorDataReceived, Sub(sender, e)
                                                SyncLock received
                                                    If e.Data IsNot Nothing Then received.Add(e.Data)
                                                End SyncLock
                                            End Sub
        socat.BeginErrorReadLine()
        Dim waited = Stopwatch.StartNew()
        Do Until File.Exists(link) OrElse waited.ElapsedMilliseconds > 10000
            Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>The commands that the stand-in has received so far.</summary>
    Public Function Commands() As List(Of String)
        Thread.Sleep(100)
        SyncLock received
            Return New List(Of String)(received)
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        socat.Kill()
        socat.WaitForExit()
    End Sub
End Class
