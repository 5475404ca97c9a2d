''' <summary>The utility's jobs: UtilForm opened under the display and its buttons clicked.</summary>
Public Class UtilFormTests
    ''' <summary>Opens UtilForm, chooses the focuser and clicks Connect, with the stand-in on its port.</summary>
    Private Shared Sub WithConnectedForm(ByVal progId As String, ByVal test As Action(Of BrareRel.UtilForm, FocuserStandInProcess))
        Using standIn As New FocuserStandInProcess(progId, "21.5"), form As New BrareRel.UtilForm
            form.Show()
            form.focuserButton2.Checked = (progId = "ASCOM.DorreVel.Focuser")
            form.ConnectBut.PerformClick()
            Try
                test(form, standIn)
            Finally
                form.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Start_OpensReadyToConnectToFocuser1()
        Using form As New BrareRel.UtilForm
            form.Show()
            Assert.True(form.ConnectBut.Enabled)
            Assert.False(form.StepInBut.Enabled Or form.StepOutBut.Enabled Or form.MoveInBut.Enabled Or form.MoveOutBut.Enabled Or form.MoveToBut.Enabled)
            Assert.True(form.focuserButton1.Checked)
            Assert.False(form.TrackingLab.Visible)
            Assert.NotNull(form.PictureBox1.Image)
            Assert.NotNull(form.PictureBox2.Image)
        End Using
    End Sub

    <Theory, MemberData(NameOf(DriverTests.Drivers), MemberType:=GetType(DriverTests))>
    Public Sub Connect_ShowsPositionAndTemperatureAndEnablesMoves(ByVal progId As String)
        WithConnectedForm(progId,
            Sub(form, standIn)
                Assert.Equal("1000", form.PositionTextBox.Text)
                Assert.Equal("21.5", form.TempTextBox.Text)
                Assert.True(form.StepInBut.Enabled And form.MoveToBut.Enabled And form.DisconnectBut.Enabled)
                Assert.False(form.ConnectBut.Enabled Or form.focuserButton1.Enabled Or form.focuserButton2.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub StepInStepOutAndMoveTo_ReachTheirPositions()
        WithConnectedForm("ASCOM.DorreVel.Focuser",
            Sub(form, standIn)
                form.MoveInOutVal.Value = 100
                form.StepOutBut.PerformClick()
                Assert.Equal("1100", form.PositionTextBox.Text)
                form.StepInBut.PerformClick()
                Assert.Equal("1000", form.PositionTextBox.Text)
                form.MoveToPosition.Value = 3000
                form.MoveToBut.PerformClick()
                Assert.Equal("3000", form.PositionTextBox.Text)
                Assert.Equal("Focuser Position", form.PosLab.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub Tracking_OnDisablesMovesAndSetup_OffRestoresThem()
        WithConnectedForm("ASCOM.MilaLor.Focuser",
            Sub(form, standIn)
                ' SetTracking toggles tracking. The first click sends CTN and disables moves and
                ' Setup; the second sends CTF and enables them again.
                form.SetTracking.PerformClick()
                Assert.False(form.StepInBut.Enabled Or form.MoveToBut.Enabled Or form.SetupBut.Enabled)
                Assert.True(form.TrackingLab.Visible)
                form.SetTracking.PerformClick()
                Assert.True(form.StepInBut.Enabled And form.MoveToBut.Enabled And form.SetupBut.Enabled)
                Assert.False(form.TrackingLab.Visible)
                Assert.Equal({"CTN", "CTF"}, standIn.Commands().Where(Function(c) c.StartsWith("CT")))
            End Sub)
    End Sub

    <Fact>
    Public Sub Disconnect_ClearsTheFieldsAndIsReadyToConnect()
        WithConnectedForm("ASCOM.MilaLor.Focuser",
            Sub(form, standIn)
                form.SetTracking.PerformClick()
                ' Disconnecting while tracking is on must make CTF the last tracking command. It
                ' must also re-enable Setup, which tracking had disabled.
                form.DisconnectBut.PerformClick()
                Assert.Equal("", form.PositionTextBox.Text)
                Assert.Equal("", form.TempTextBox.Text)
                Assert.True(form.ConnectBut.Enabled And form.focuserButton1.Enabled)
                Assert.False(form.StepInBut.Enabled Or form.DisconnectBut.Enabled Or form.TrackingLab.Visible)
                Assert.True(form.SetupBut.Enabled)
                Assert.Equal("CTF", standIn.Commands().Last(Function(c) c.StartsWith("CT")))
            End Sub)
    End Sub

    <Fact>
    Public Sub Timer_RefreshesTheTemperature_AgainAfterATickDuringAMove()
        WithConnectedForm("ASCOM.MilaLor.Focuser",
            Sub(form, standIn)
                ' A 50 ms interval gives about ten ticks in the 500 ms measured below.
                form.Timer1.Interval = 50
                ' Another client of the driver moves the focuser while the timer ticks.
                Dim otherClient = DirectCast(CreateObject("ASCOM.MilaLor.Focuser"), IFocuserV2)
                otherClient.Move(9000)
                While otherClient.IsMoving
                    Application.DoEvents()
                    Thread.Sleep(20)
                End While
                ' This counts the ?T reads made up to the end of the move. More must follow during
                ' 500 ms of ticks, which shows that the timer kept reading the temperature after
                ' it ticked during the move.
                Dim temperatureReads = standIn.Commands().Where(Function(c) c = "?T").Count()
                Dim ticking = Stopwatch.StartNew()
                While ticking.ElapsedMilliseconds < 500
                    Application.DoEvents()
                    Thread.Sleep(20)
                End While
                Assert.True(standIn.Commands().Where(Function(c) c = "?T").Count() > temperatureReads)
            End Sub)
    End Sub
End Class
