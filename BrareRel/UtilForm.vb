Public Class UtilForm
    ''' <summary>
    ''' Last position read from the driver. GetPosition keeps the previous value when a read fails.
    ''' The step and hold handlers use it as the starting point for relative moves.
    ''' </summary>
    Dim CurrentPosition As Int64
    ''' <summary>
    ''' Holds either the driver's temperature reading or the text "N/A", so it is left untyped.
    ''' </summary>
    Dim Temperature
    ''' <summary>
    ''' Late-bound ASCOM driver object. It is Nothing before the first connect and after disconnect.
    ''' Every member call on it is resolved at run time.
    ''' </summary>
    Dim ZalbemexFocuser
    ''' <summary>
    ''' Absolute target position passed to Move, not a step count.
    ''' </summary>
    Dim MoveVal
    Dim MoveDir As String
    ''' <summary>
    ''' Upper travel limit from the driver's MaxStep. It is read once per connection in GetAllData.
    ''' </summary>
    Dim MaxVal
    Dim FocuserConnected As Boolean
    Dim TemperatureAvailable As Boolean
    Dim FocuserIsMoving As Boolean
    ''' <summary>
    ''' Set by a left-button MouseDown. It is cleared by MouseUp or when a travel limit is reached,
    ''' and it ends the hold-to-move loops.
    ''' </summary>
    Dim MoveButHeld As Boolean

    ''' <summary>
    ''' The form opens in the not-connected state, with the first driver preselected.
    ''' </summary>
    Private Sub UtilForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ConnectActive()
        focuserButton1.Checked = True
        TrackingLab.Visible = False
        Me.TopMost = False
    End Sub

    ''' <summary>
    ''' Sets the controls for the not-connected state: only Connect and the driver choice are
    ''' usable.
    ''' </summary>
    Private Sub ConnectActive()
        ConnectBut.Enabled = True
        DisconnectBut.Enabled = False
        DisableMoveButtons()
        focuserButton1.Enabled = True
        focuserButton2.Enabled = True
    End Sub

    ''' <summary>
    ''' Sets the controls for the connected state: Disconnect and the move buttons become usable.
    ''' </summary>
    Private Sub DisconnectActive()
        ConnectBut.Enabled = False
        DisconnectBut.Enabled = True
        EnableMoveButtons()
        ' The focuser choice is locked while connected, because ZalbemexFocuser is bound to one
        ' driver.
        focuserButton1.Enabled = False
        focuserButton2.Enabled = False
    End Sub

    Private Sub EnableMoveButtons()
        StepInBut.Enabled = True
        StepOutBut.Enabled = True
        MoveInBut.Enabled = True
        MoveOutBut.Enabled = True
        MoveToBut.Enabled = True
    End Sub

    Private Sub DisableMoveButtons()
        StepInBut.Enabled = False
        StepOutBut.Enabled = False
        MoveInBut.Enabled = False
        MoveOutBut.Enabled = False
        MoveToBut.Enabled = False
    End Sub

    ''' <summary>
    ''' The order matters: create the object, link it, then read position, limits and temperature.
    ''' Buttons and the timer are enabled only after that, so neither a move nor Tick runs before
    ''' MaxVal and TemperatureAvailable are set.
    ''' </summary>
    Private Sub connect_focuser()
        CreateFocuser()
        CheckFocuserExists()
        If (FocuserConnected = True) Then
            GetAllData()
            DisconnectActive()
            Timer1.Enabled = True
        Else
            ConnectActive()
            Timer1.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The selected radio button picks which driver to instantiate. If CreateObject throws, no
    ''' assignment happens and the field keeps its earlier value, which is normally Nothing.
    ''' </summary>
    Private Sub CreateFocuser()
        If (focuserButton1.Checked = True) Then
            Try
                ZalbemexFocuser = CreateObject("ASCOM.MilaLor.Focuser") ' Re/create ASCOM client
            Catch ex As Exception
                MessageBox.Show("Could not create object for Zalbemex Focuser! Ensure driver is installed", "Can't create object ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            Try
                ZalbemexFocuser = CreateObject("ASCOM.DorreVel.Focuser") ' Re/create ASCOM client
            Catch ex As Exception
                MessageBox.Show("Could not create object for Zalbemex Focuser 2! Ensure driver is installed", "Can't create object ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Setting link on a Nothing object also throws, so a failed CreateFocuser is reported here as
    ''' no connection.
    ''' </summary>
    Private Sub CheckFocuserExists()
        Try
            ZalbemexFocuser.link = True
            FocuserConnected = True
        Catch ex As Exception
            MessageBox.Show("Could not connect to Zalbemex Focuser!", "No Connection", MessageBoxButtons.OK, MessageBoxIcon.Error)
            FocuserConnected = False
        End Try
    End Sub

    ''' <summary>
    ''' Temperature compensation is switched off first and the tracking controls are restored.
    ''' SetTracking had disabled SetupBut and changed the button text.
    ''' </summary>
    Private Sub disconnect_focuser()
        If ZalbemexFocuser.tempcomp = True Then
            ZalbemexFocuser.tempcomp = False
            SetTracking.Text = "Tracking ON"
            TrackingLab.Visible = False
            SetupBut.Enabled = True
        End If
        ' The timer stops before the object is released, so Tick never calls members on Nothing.
        Timer1.Enabled = False
        ZalbemexFocuser.tempcomp = False
        ZalbemexFocuser.link = False
        FocuserConnected = False
        ZalbemexFocuser = Nothing
        ConnectActive()
    End Sub

    Private Sub ConnectBut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectBut.Click
        connect_focuser()
    End Sub

    Private Sub DisconnectBut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisconnectBut.Click
        disconnect_focuser()
        PositionTextBox.Text = ""
        TempTextBox.Text = ""
    End Sub

    ''' <summary>
    ''' Temperature is probed once. If the read throws, TemperatureAvailable stays False for this
    ''' connection. Tick then skips temperature reads and SetTracking refuses to turn compensation
    ''' on.
    ''' </summary>
    Private Sub GetAllData()
        GetPosition()
        MaxVal = ZalbemexFocuser.MaxStep
        TemperatureAvailable = True
        Try
            Temperature = ZalbemexFocuser.Temperature
        Catch ex As Exception
            TemperatureAvailable = False
            Temperature = "N/A"
        End Try
        ' The value is shown as text, either the reading or "N/A".
        TempTextBox.Text = Temperature
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' A failed read is ignored, and the text box shows the last known position.
    ''' </summary>
    Private Sub GetPosition()
        Try
            CurrentPosition = ZalbemexFocuser.Position
        Catch ex As Exception
        End Try
        PositionTextBox.Text = CurrentPosition
    End Sub

    Private Sub StepInBut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StepInBut.Click
        ' Steps inward by the amount in MoveInOutVal, as a new absolute target. For example, at
        ' 1000 with an increment of 50, the target is 950.
        If CurrentPosition > 0 Then
            MoveVal = CurrentPosition - MoveInOutVal.Value
            DisableMoveButtons()
            MoveFocuser()
            EnableMoveButtons()
        End If
    End Sub

    Private Sub StepOutBut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StepOutBut.Click
        ' The mirror of StepIn, bounded by MaxVal. For example, at 1000 with an increment of 50,
        ' the target is 1050.
        If CurrentPosition < MaxVal Then
            MoveVal = CurrentPosition + MoveInOutVal.Value
            DisableMoveButtons()
            MoveFocuser()
            EnableMoveButtons()
        End If
    End Sub

    ''' <summary>
    ''' Blocks until the move ends, polling IsMoving every 500 ms and refreshing the position. The
    ''' timer is paused so Tick does not query the driver during the move. The DoEvents calls keep
    ''' the UI painting and let the MouseUp that ends a hold-to-move loop get through. At the end
    ''' the timer is re-enabled in every case.
    ''' </summary>
    Private Sub MoveFocuser()
        Timer1.Enabled = False
        PosLab.ForeColor = Color.Red
        PosLab.Text = "        Moving"
        Application.DoEvents()

        ZalbemexFocuser.Move(MoveVal)
        FocuserIsMoving = ZalbemexFocuser.IsMoving
        While FocuserIsMoving = True
            Threading.Thread.Sleep(500)
            FocuserIsMoving = ZalbemexFocuser.IsMoving
            GetPosition()
            Application.DoEvents()
        End While
        GetPosition()
        PosLab.ForeColor = Color.Black
        PosLab.Text = "Focuser Position"
        Application.DoEvents()
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' If the target equals the current position, the handler returns without calling the driver.
    ''' </summary>
    Private Sub MoveToBut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveToBut.Click
        MoveVal = MoveToPosition.Value
        If (MoveVal = CurrentPosition) Then
            Exit Sub
        End If
        DisableMoveButtons()
        MoveFocuser()
        EnableMoveButtons()
    End Sub

    ''' <summary>
    ''' The timer is paused while the modal setup dialog is open. When not connected, a temporary
    ''' object is created only to show the dialog and is then released, so no connection is left
    ''' open.
    ''' </summary>
    Private Sub SetupBut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetupBut.Click
        Timer1.Enabled = False
        If (FocuserConnected = True) Then
            ZalbemexFocuser.setupdialog()
        Else
            CreateFocuser()
            If ZalbemexFocuser IsNot Nothing Then
                ZalbemexFocuser.setupdialog()
            End If
            ZalbemexFocuser = Nothing
        End If
        If (FocuserConnected = True) Then
            Timer1.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Each step has its own Try block, so a failure such as calling link on Nothing does not stop
    ''' the remaining cleanup.
    ''' </summary>
    Private Sub UtilForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            ZalbemexFocuser.link = False
        Catch ex As Exception
        End Try
        Try
            FocuserConnected = False
        Catch ex As Exception
        End Try
        Try
            ZalbemexFocuser = Nothing
        Catch ex As Exception
        End Try
    End Sub

    Private Sub MoveInBut_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MoveInBut.MouseDown
        ' Only the left button starts the loop. The loop runs inside this handler and moves one
        ' increment per pass through MoveFocuser.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            MoveButHeld = True
        End If
        ' Repeats moves one increment at a time until MouseUp clears MoveButHeld. MouseUp can only run
        ' during the DoEvents calls inside MoveFocuser. The loop also ends at position 0.
        Do While MoveButHeld = True
            If CurrentPosition > 0 Then
                MoveVal = CurrentPosition - MoveInOutVal.Value
                MoveFocuser()
            Else
                MoveButHeld = False
            End If
        Loop
    End Sub

    Private Sub MoveInBut_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MoveInBut.MouseUp
        MoveButHeld = False
    End Sub

    Private Sub MoveOutBut_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MoveOutBut.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            MoveButHeld = True
        End If
        ' Same loop as MoveIn, but it stops once CurrentPosition is no longer below MaxVal.
        Do While MoveButHeld = True
            If CurrentPosition < MaxVal Then
                MoveVal = CurrentPosition + MoveInOutVal.Value
                MoveFocuser()
            Else
                MoveButHeld = False
            End If
        Loop
    End Sub

    Private Sub MoveOutBut_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MoveOutBut.MouseUp
        MoveButHeld = False
    End Sub

    Private Sub OnTopChk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnTopChk.CheckedChanged
        If OnTopChk.CheckState = CheckState.Checked Then
            Me.TopMost = True
        Else
            Me.TopMost = False
        End If
    End Sub

    ''' <summary>
    ''' Runs only while connected and not inside MoveFocuser. It skips the tick while the driver
    ''' reports motion, then refreshes the temperature. With compensation on, the driver moves the
    ''' focuser by itself, so the position is re-read.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        FocuserIsMoving = ZalbemexFocuser.IsMoving
        If FocuserIsMoving = True Then
            Exit Sub
        End If
        If TemperatureAvailable = True Then
            FocuserIsMoving = ZalbemexFocuser.IsMoving
            If FocuserIsMoving = False Then
                Try
                    Temperature = ZalbemexFocuser.Temperature
                    TempTextBox.Text = Temperature
                Catch ex As Exception
                End Try
            End If
        End If
        If ZalbemexFocuser.tempcomp = True Then
            GetPosition()
        End If

    End Sub

    Private Sub wwwLab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wwwLab.Click
        System.Diagnostics.Process.Start("http://www.focus-maker.example")
    End Sub

    ''' <summary>
    ''' Toggles the driver's temperature compensation. While it is on, manual moves and setup are
    ''' disabled so they cannot conflict with the driver's own moves.
    ''' </summary>
    Private Sub SetTracking_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetTracking.Click
        If (FocuserConnected = True) Then
            If (TemperatureAvailable = False) Then
                Exit Sub
            End If
            ' FocuserIsMoving holds the last value seen by Tick or MoveFocuser; it is not read
            ' fresh here.
            If (FocuserIsMoving = True) Then
                Exit Sub
            End If
            If (ZalbemexFocuser.tempcomp = False) Then
                DisableMoveButtons()
                SetupBut.Enabled = False
                ZalbemexFocuser.tempcomp = True
                SetTracking.Text = "Tracking OFF"
                TrackingLab.Visible = True
            Else
                EnableMoveButtons()
                SetupBut.Enabled = True
                ZalbemexFocuser.tempcomp = False
                SetTracking.Text = "Tracking ON"
                TrackingLab.Visible = False
                ' When compensation turns off, the position is re-read because the driver may have
                ' moved the focuser while it was on.
                GetPosition()
            End If
            Application.DoEvents()
        End If
    End Sub
End Class
