<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The driver jobs, each through a driver created by its ProgID as the utility does.</summary>
Public Class DriverTests
    ''' <summary>
    ''' Both driver ProgIDs, the data for most theories here and for UtilFormTests. Test
    ''' parallelization is off for the whole assembly because every test shares the process's
    ''' environment variables, the profile files and the COM links in FocuserStandInProcess.Folder.
    ''' </summary>
    Public Shared ReadOnly Drivers As New TheoryData(Of String) From {"ASCOM.MilaLor.Focuser", "ASCOM.DorreVel.Focuser"}

    Private Shared Sub WithConnected(ByVal progId As String, ByVal temperature As String, ByVal test As Action(Of IFocuserV2, FocuserStandInProcess))
        Using standIn As New FocuserStandInProcess(progId, temperature)
            Dim focuser = DirectCast(CreateObject(progId), IFocuserV2)
            focuser.Connected = True
            Try
                test(focuser, standIn)
            Finally
                focuser.Connected = False
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Polls IsMoving every 50 ms for at most 20 s and then returns without failing. A move that
    ''' never ends therefore shows up as a wrong Position in the next assertion rather than as a
    ''' hung test.
    ''' </summary>
    Private Shared Sub WaitWhileMoving(ByVal focuser As IFocuserV2)
        Dim waited = Stopwatch.StartNew()
        While focuser.IsMoving AndAlso waited.ElapsedMilliseconds < 20000
            Thread.Sleep(50)
        End While
    End Sub

    <Theory, MemberData(NameOf(Drivers))>
    Public Sub RegisterASCOM_RecordsTheDriverUnderItsOwnProgID(ByVal progId As String)
        ' RegisterASCOM is found by reflection on the driver's own type and called as a shared
        ' method that takes that type. The Chooser description is read back as the profile value
        ' with an empty name, which is what Register writes in the profile stub.
        Dim driverType = CreateObject(progId).GetType()
        driverType.GetMethod("RegisterASCOM").Invoke(Nothing, New Object() {driverType})
        Assert.Equal("EltaFen V2 Focuser 2", New Profile With {.DeviceType = "Focuser"}.GetValue(progId, "", "", ""))
    End Sub

    <Theory, MemberData(NameOf(Drivers))>
    Public Sub Connect_ChecksTheDeviceAndLoadsItsData(ByVal progId As String)
        WithConnected(progId, "21.5",
            Sub(focuser, standIn)
                Assert.True(focuser.Link)
                Assert.Equal("??", standIn.Commands().First())
                Assert.Equal(1000, focuser.Position)
                Assert.Equal(10000, focuser.MaxStep)
                Assert.Equal(10000, focuser.MaxIncrement)
                Assert.Equal(5.0, focuser.StepSize)
                Assert.True(focuser.Absolute)
                Assert.False(focuser.IsMoving)
                ' Link is expected to act as Connected, so clearing it disconnects the driver.
                focuser.Link = False
                Assert.False(focuser.Connected)
            End Sub)
    End Sub

    <Theory, MemberData(NameOf(Drivers))>
    Public Sub Connect_WithoutTheDevice_ThrowsAndStaysDisconnected(ByVal progId As String)
        Call New Profile With {.DeviceType = "Focuser"}.WriteValue(progId, "COM Port 1", "8")
        Dim focuser = DirectCast(CreateObject(progId), IFocuserV2)
        Assert.ThrowsAny(Of Exception)(Sub() focuser.Connected = True)
        Assert.False(focuser.Connected)
    End Sub

    <Theory, MemberData(NameOf(Drivers))>
    Public Sub Move_SmallMovesFinishAtOnce_LargeOnesRunInTheBackground(ByVal progId As String)
        WithConnected(progId, "21.5",
            Sub(focuser, standIn)
                ' From 1000 this is 100 steps, sent as CO100, and the test expects the move to be
                ' finished by the time Move returns.
                focuser.Move(1100)
                Assert.False(focuser.IsMoving)
                Assert.Equal(1100, focuser.Position)
                ' The focuser is already at 1100, so no command may be sent, as the final command
                ' list shows.
                focuser.Move(1100)
                focuser.Move(5000)
                Assert.True(focuser.IsMoving)
                focuser.Move(8000)
                Assert.Throws(Of ASCOM.InvalidOperationException)(Sub() focuser.TempComp = True)
                WaitWhileMoving(focuser)
                Assert.Equal(5000, focuser.Position)
                Assert.Equal({"CO100", "CO3900"}, standIn.Commands().Where(Function(c) c.StartsWith("C")))
            End Sub)
    End Sub

    <Theory, MemberData(NameOf(Drivers))>
    Public Sub Move_OnARelativeFocuser_LeavesItStill(ByVal progId As String)
        WithConnected(progId, "21.5 relative",
            Sub(focuser, standIn)
                Assert.False(focuser.Absolute)
                focuser.Move(2000)
                Assert.False(focuser.IsMoving)
            End Sub)
    End Sub

    <Theory, MemberData(NameOf(Drivers))>
    Public Sub Move_ClampsTheTargetTo0AndMaxStep(ByVal progId As String)
        WithConnected(progId, "21.5",
            Sub(focuser, standIn)
                focuser.Move(-50)
                WaitWhileMoving(focuser)
                Assert.Equal(0, focuser.Position)
                focuser.Move(20000)
                WaitWhileMoving(focuser)
                Assert.Equal(10000, focuser.Position)
            End Sub)
    End Sub

    <Theory, MemberData(NameOf(Drivers))>
    Public Sub Halt_StopsABackgroundMoveAndReadsThePositionBack(ByVal progId As String)
        WithConnected(progId, "21.5",
            Sub(focuser, standIn)
                focuser.Move(9000)
                Thread.Sleep(300)
                focuser.Halt()
                Assert.False(focuser.IsMoving)
                Dim stopped = focuser.Position
                Assert.InRange(stopped, 1001, 8999)
                Thread.Sleep(300)
                Assert.Equal(stopped, focuser.Position)
                Assert.Contains("CH", standIn.Commands())
            End Sub)
    End Sub

    <Theory>
    <InlineData("ASCOM.MilaLor.Focuser", "21.5", 21.5)>
    <InlineData("ASCOM.DorreVel.Focuser", "-5", -5.0)>
    Public Sub Temperature_IsReadInHalfDegrees(ByVal progId As String, ByVal standInTemperature As String, ByVal expected As Double)
        WithConnected(progId, standInTemperature, Sub(focuser, standIn) Assert.Equal(expected, focuser.Temperature))
    End Sub

    <Theory, MemberData(NameOf(Drivers))>
    Public Sub Temperature_WithoutASensor_IsNotImplemented(ByVal progId As String)
        WithConnected(progId, "none", Sub(focuser, standIn) Assert.Throws(Of ASCOM.PropertyNotImplementedException)(Function() focuser.Temperature))
    End Sub

    <Theory, MemberData(NameOf(Drivers))>
    Public Sub TempComp_IsSentToTheDevice_AndRefusesMovesWhileOn(ByVal progId As String)
        WithConnected(progId, "21.5",
            Sub(focuser, standIn)
                Assert.True(focuser.TempCompAvailable)
                focuser.TempComp = True
                Assert.Throws(Of ASCOM.InvalidOperationException)(Sub() focuser.Move(2000))
                focuser.TempComp = False
                Assert.Equal({"CTN", "CTF"}, standIn.Commands().Where(Function(c) c.StartsWith("C")))
            End Sub)
    End Sub

    ''' <summary>Opens the setup dialog of a new driver instance and hands it to answer, which closes it.</summary>
    Private Shared Sub ShowSetup(ByVal progId As String, ByVal answer As Action(Of Form, TextBox, CheckBox, CheckBox))
        ' The driver is created only to call SetupDialog and is never connected. A Forms timer is
        ' used because its Tick runs on this thread while SetupDialog waits on its dialog. The
        ' newest open form is taken to be the dialog, and its two check boxes are passed in
        ' Controls order, which the callers treat as trace, then asynchronous. The answer action
        ' must close the dialog, or SetupDialog never returns.
        Dim focuser = DirectCast(CreateObject(progId), IFocuserV2)
        Using timer As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       Dim dialog = Application.OpenForms.OfType(Of Form)().LastOrDefault()
                                       If dialog Is Nothing Then Return
                                       timer.Stop()
                                       Dim checks = dialog.Controls.OfType(Of CheckBox)().ToArray()
                                       answer(dialog, dialog.Controls.OfType(Of TextBox)().Single(), checks(0), checks(1))
                                   End Sub
            timer.Start()
            focuser.SetupDialog()
        End Using
    End Sub

    <Theory>
    <InlineData("ASCOM.MilaLor.Focuser", "ASCOM.DorreVel.Focuser")>
    <InlineData("ASCOM.DorreVel.Focuser", "ASCOM.MilaLor.Focuser")>
    Public Sub SetupDialog_SavesOnOKToThisDriversProfileAlone(ByVal progId As String, ByVal otherProgId As String)
        ' The other driver's port is first set to a known value, so the last assertion shows that
        ' OK wrote to this driver's profile alone.
        Dim profile As New Profile With {.DeviceType = "Focuser"}
        profile.WriteValue(otherProgId, "COM Port 1", "4")
        Try
            ShowSetup(progId, Sub(dialog, comPort, trace, asynchronous)
                                  comPort.Text = "9"
                                  trace.Checked = True
                                  asynchronous.Checked = False
                                  dialog.AcceptButton.PerformClick()
                              End Sub)
            ' The second dialog must show the values that OK saved, and Cancel must leave the
            ' edited port 5 unsaved.
            ShowSetup(progId, Sub(dialog, comPort, trace, asynchronous)
                                  Assert.Equal({"9", "True", "False"}, {comPort.Text, trace.Checked.ToString(), asynchronous.Checked.ToString()})
                                  comPort.Text = "5"
                                  DirectCast(dialog.CancelButton, Button).PerformClick()
                              End Sub)
            Assert.Equal("9", profile.GetValue(progId, "COM Port 1", "", ""))
            Assert.Equal("4", profile.GetValue(otherProgId, "COM Port 1", "", ""))
        Finally
            ' These values are put back so that later tests run with tracing off and with
            ' background moves, which the Move tests expect.
            profile.WriteValue(progId, "Trace Enabled", "False")
            profile.WriteValue(progId, "Asynchronous Moves", "True")
        End Try
    End Sub

    <Theory, MemberData(NameOf(Drivers))>
    Public Sub Identity_AndTheCallsItDoesNotSupport(ByVal progId As String)
        ' None of these calls needs the device, so the driver is never connected here.
        Dim focuser = DirectCast(CreateObject(progId), IFocuserV2)
        Dim version = focuser.GetType().Assembly.GetName().Version
        Assert.Equal("EltaFen Focuser 2", focuser.Description)
        Assert.Equal("EltaFen Focuser 2", focuser.Name)
        Assert.Equal("EltaFen Driver2 Version " & version.ToString(), focuser.DriverInfo)
        Assert.Equal($"{version.Major}.{version.Minor}", focuser.DriverVersion)
        Assert.Equal(2S, focuser.InterfaceVersion)
        Assert.Empty(focuser.SupportedActions)
        Assert.Throws(Of ASCOM.ActionNotImplementedException)(Function() focuser.Action("Park", ""))
        Assert.Throws(Of ASCOM.MethodNotImplementedException)(Sub() focuser.CommandBlind("??"))
        Assert.Throws(Of ASCOM.MethodNotImplementedException)(Function() focuser.CommandBool("??"))
        Assert.Throws(Of ASCOM.MethodNotImplementedException)(Function() focuser.CommandString("??"))
        ' The driver is disposed twice, and the second call is expected not to throw.
        focuser.Dispose()
        focuser.Dispose()
    End Sub

    <Theory, MemberData(NameOf(Drivers))>
    Public Sub TraceLog_IsWrittenOnlyWhileTraceIsOn(ByVal progId As String)
        Dim profile As New Profile With {.DeviceType = "Focuser"}
        Try
            For Each traceOn In {True, False}
                ' Each pass gets its own log folder, set before the driver is created, so a file
                ' written during the traced pass cannot count for the untraced one.
                Dim logs = Path.Combine(FocuserStandInProcess.Folder, $"Logs-{progId}-{traceOn}")
                Environment.SetEnvironmentVariable("ASCOM_LOG_DIR", logs)
                ' Because the passes run True then False, the profile is left with Trace Enabled
                ' False for later tests.
                profile.WriteValue(progId, "Trace Enabled", traceOn.ToString())
                Dim focuser = DirectCast(CreateObject(progId), IFocuserV2)
                Assert.Equal("EltaFen Focuser 2", focuser.Name)
                focuser.Dispose()
                ' The driver is disposed before the folder is searched for its "Name Get" line.
                ' With trace off, the folder may not exist at all.
                Assert.Equal(traceOn, Directory.Exists(logs) AndAlso Directory.GetFiles(logs).Any(Function(f) File.ReadAllText(f).Contains("Name Get")))
            Next
        Finally
            ' Restores the log folder that the shared constructor of FocuserStandInProcess set.
            Environment.SetEnvironmentVariable("ASCOM_LOG_DIR", Path.Combine(FocuserStandInProcess.Folder, "Logs"))
        End Try
    End Sub
End Class
