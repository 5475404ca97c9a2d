''' <summary>
''' The driver's setup dialog: the COM port number, trace on or off and asynchronous moves. OK
''' saves them to the driver's profile and Cancel does not; ConfigMode is True while it is open.
''' </summary>
Public Class frmSetup
    Inherits Form

    ''' <summary>
    ''' The port number is kept as text; ConnectFocuser reads it with Val, so a non-numeric entry
    ''' becomes port 0.
    ''' </summary>
    Friend WithEvents ComPortBox As New TextBox With {.Location = New Point(120, 12), .Width = 60}
    Friend WithEvents TraceCheck As New CheckBox With {.Text = "Trace on", .Location = New Point(12, 44), .AutoSize = True}
    Friend WithEvents AsyncCheck As New CheckBox With {.Text = "Asynchronous moves", .Location = New Point(12, 70), .AutoSize = True}
    ''' <summary>
    ''' Both buttons close the modal dialog through DialogResult, and OK's Click handler runs before
    ''' it closes.
    ''' </summary>
    Friend WithEvents OKBut As New Button With {.Text = "OK", .Location = New Point(12, 104), .DialogResult = DialogResult.OK}
    Friend WithEvents CancelBut As New Button With {.Text = "Cancel", .Location = New Point(100, 104), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Focuser Setup"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(240, 142)
        AcceptButton = OKBut
        CancelButton = CancelBut
        Controls.AddRange({New Label With {.Text = "COM port", .Location = New Point(12, 15), .AutoSize = True}, ComPortBox, TraceCheck, AsyncCheck, OKBut, CancelBut})
    End Sub

    ''' <summary>
    ''' The controls are refilled from the shared settings each time the form is shown, and while
    ''' ConfigMode is True GetTempVal and SetTempTracking send nothing to the device.
    ''' </summary>
    Private Sub frmSetup_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ConfigMode = True
        ComPortBox.Text = comPortNumberString
        TraceCheck.Checked = TLEnabled
        AsyncCheck.Checked = focuserMovesAsynchronously
    End Sub

    ''' <summary>
    ''' The driver constructor copies TLEnabled into the trace logger, so a trace change here
    ''' reaches driver instances created afterwards.
    ''' </summary>
    Private Sub OKBut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OKBut.Click
        comPortNumberString = ComPortBox.Text
        TLEnabled = TraceCheck.Checked
        focuserMovesAsynchronously = AsyncCheck.Checked
        WriteProfile()
    End Sub

    ''' <summary>
    ''' This runs for OK, Cancel and the close box alike, so ConfigMode is reset however the dialog
    ''' ends.
    ''' </summary>
    Private Sub frmSetup_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ConfigMode = False
    End Sub
End Class
