<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UtilForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PosLab = New System.Windows.Forms.Label()
        Me.PositionTextBox = New System.Windows.Forms.TextBox()
        Me.ConnectBut = New System.Windows.Forms.Button()
        Me.DisconnectBut = New System.Windows.Forms.Button()
        Me.TempTextBox = New System.Windows.Forms.TextBox()
        Me.MoveInOutVal = New System.Windows.Forms.NumericUpDown()
        Me.MoveToPosition = New System.Windows.Forms.NumericUpDown()
        Me.StepInBut = New System.Windows.Forms.Button()
        Me.StepOutBut = New System.Windows.Forms.Button()
        Me.MoveToBut = New System.Windows.Forms.Button()
        Me.TempLab = New System.Windows.Forms.Label()
        Me.SetupBut = New System.Windows.Forms.Button()
        Me.wwwLab = New System.Windows.Forms.Label()
        Me.mailLab = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.incLab = New System.Windows.Forms.Label()
        Me.absLab = New System.Windows.Forms.Label()
        Me.focuserButton1 = New System.Windows.Forms.RadioButton()
        Me.focuserButton2 = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.MoveInBut = New System.Windows.Forms.Button()
        Me.MoveOutBut = New System.Windows.Forms.Button()
        Me.OnTopChk = New System.Windows.Forms.CheckBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SetTracking = New System.Windows.Forms.Button()
        Me.TrackingLab = New System.Windows.Forms.Label()
        CType(Me.MoveInOutVal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MoveToPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PosLab
        '
        Me.PosLab.AutoSize = True
        Me.PosLab.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PosLab.Location = New System.Drawing.Point(74, 8)
        Me.PosLab.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.PosLab.Name = "PosLab"
        Me.PosLab.Size = New System.Drawing.Size(114, 15)
        Me.PosLab.TabIndex = 0
        Me.PosLab.Text = "Focuser Position"
        Me.PosLab.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'PositionTextBox
        '
        Me.PositionTextBox.Cursor = System.Windows.Forms.Cursors.No
        Me.PositionTextBox.Enabled = False
        Me.PositionTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 36.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PositionTextBox.ForeColor = System.Drawing.Color.Black
        Me.PositionTextBox.HideSelection = False
        Me.PositionTextBox.Location = New System.Drawing.Point(20, 29)
        Me.PositionTextBox.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.PositionTextBox.Name = "PositionTextBox"
        Me.PositionTextBox.ShortcutsEnabled = False
        Me.PositionTextBox.Size = New System.Drawing.Size(230, 62)
        Me.PositionTextBox.TabIndex = 1
        Me.PositionTextBox.TabStop = False
        Me.PositionTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ConnectBut
        '
        Me.ConnectBut.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ConnectBut.Location = New System.Drawing.Point(307, 161)
        Me.ConnectBut.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.ConnectBut.Name = "ConnectBut"
        Me.ConnectBut.Size = New System.Drawing.Size(107, 39)
        Me.ConnectBut.TabIndex = 2
        Me.ConnectBut.Text = "Connect"
        Me.ConnectBut.UseVisualStyleBackColor = True
        '
        'DisconnectBut
        '
        Me.DisconnectBut.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DisconnectBut.Location = New System.Drawing.Point(307, 204)
        Me.DisconnectBut.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.DisconnectBut.Name = "DisconnectBut"
        Me.DisconnectBut.Size = New System.Drawing.Size(107, 39)
        Me.DisconnectBut.TabIndex = 3
        Me.DisconnectBut.Text = "Disconnect"
        Me.DisconnectBut.UseVisualStyleBackColor = True
        '
        'TempTextBox
        '
        Me.TempTextBox.Enabled = False
        Me.TempTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 36.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TempTextBox.ForeColor = System.Drawing.Color.Red
        Me.TempTextBox.Location = New System.Drawing.Point(292, 29)
        Me.TempTextBox.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.TempTextBox.Name = "TempTextBox"
        Me.TempTextBox.ShortcutsEnabled = False
        Me.TempTextBox.Size = New System.Drawing.Size(137, 62)
        Me.TempTextBox.TabIndex = 4
        Me.TempTextBox.TabStop = False
        Me.TempTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'MoveInOutVal
        '
        Me.MoveInOutVal.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MoveInOutVal.Location = New System.Drawing.Point(21, 118)
        Me.MoveInOutVal.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MoveInOutVal.Maximum = New Decimal(New Integer() {64000, 0, 0, 0})
        Me.MoveInOutVal.Name = "MoveInOutVal"
        Me.MoveInOutVal.Size = New System.Drawing.Size(111, 26)
        Me.MoveInOutVal.TabIndex = 5
        Me.MoveInOutVal.TabStop = False
        Me.MoveInOutVal.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.MoveInOutVal.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'MoveToPosition
        '
        Me.MoveToPosition.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MoveToPosition.Location = New System.Drawing.Point(138, 118)
        Me.MoveToPosition.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MoveToPosition.Maximum = New Decimal(New Integer() {64000, 0, 0, 0})
        Me.MoveToPosition.Name = "MoveToPosition"
        Me.MoveToPosition.Size = New System.Drawing.Size(111, 26)
        Me.MoveToPosition.TabIndex = 6
        Me.MoveToPosition.TabStop = False
        Me.MoveToPosition.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.MoveToPosition.Value = New Decimal(New Integer() {1000, 0, 0, 0})
        '
        'StepInBut
        '
        Me.StepInBut.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StepInBut.Location = New System.Drawing.Point(21, 161)
        Me.StepInBut.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.StepInBut.Name = "StepInBut"
        Me.StepInBut.Size = New System.Drawing.Size(56, 39)
        Me.StepInBut.TabIndex = 7
        Me.StepInBut.Text = "Step In"
        Me.StepInBut.UseVisualStyleBackColor = True
        '
        'StepOutBut
        '
        Me.StepOutBut.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StepOutBut.Location = New System.Drawing.Point(77, 161)
        Me.StepOutBut.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.StepOutBut.Name = "StepOutBut"
        Me.StepOutBut.Size = New System.Drawing.Size(56, 39)
        Me.StepOutBut.TabIndex = 8
        Me.StepOutBut.Text = "Step Out"
        Me.StepOutBut.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.StepOutBut.UseVisualStyleBackColor = True
        '
        'MoveToBut
        '
        Me.MoveToBut.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MoveToBut.Location = New System.Drawing.Point(138, 161)
        Me.MoveToBut.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MoveToBut.Name = "MoveToBut"
        Me.MoveToBut.Size = New System.Drawing.Size(111, 39)
        Me.MoveToBut.TabIndex = 9
        Me.MoveToBut.Text = "Move To"
        Me.MoveToBut.UseVisualStyleBackColor = True
        '
        'TempLab
        '
        Me.TempLab.AutoSize = True
        Me.TempLab.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TempLab.Location = New System.Drawing.Point(316, 8)
        Me.TempLab.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.TempLab.Name = "TempLab"
        Me.TempLab.Size = New System.Drawing.Size(93, 15)
        Me.TempLab.TabIndex = 10
        Me.TempLab.Text = "Temperature "
        Me.TempLab.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'SetupBut
        '
        Me.SetupBut.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SetupBut.Location = New System.Drawing.Point(307, 249)
        Me.SetupBut.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.SetupBut.Name = "SetupBut"
        Me.SetupBut.Size = New System.Drawing.Size(107, 39)
        Me.SetupBut.TabIndex = 13
        Me.SetupBut.Text = "Setup"
        Me.SetupBut.UseVisualStyleBackColor = True
        '
        'wwwLab
        '
        Me.wwwLab.AutoSize = True
        Me.wwwLab.Cursor = System.Windows.Forms.Cursors.Hand
        Me.wwwLab.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.wwwLab.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.wwwLab.Location = New System.Drawing.Point(135, 323)
        Me.wwwLab.Name = "wwwLab"
        Me.wwwLab.Size = New System.Drawing.Size(144, 13)
        Me.wwwLab.TabIndex = 15
        Me.wwwLab.Text = "www.focus-maker.example"
        '
        'mailLab
        '
        Me.mailLab.AutoSize = True
        Me.mailLab.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mailLab.Location = New System.Drawing.Point(306, 323)
        Me.mailLab.Name = "mailLab"
        Me.mailLab.Size = New System.Drawing.Size(123, 13)
        Me.mailLab.TabIndex = 16
        Me.mailLab.Text = "info@focus-maker.example"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.LA56
        Me.PictureBox1.Location = New System.Drawing.Point(3, 280)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(56, 56)
        Me.PictureBox1.TabIndex = 18
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.ASCOM
        Me.PictureBox2.Location = New System.Drawing.Point(65, 280)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(48, 56)
        Me.PictureBox2.TabIndex = 17
        Me.PictureBox2.TabStop = False
        '
        'incLab
        '
        Me.incLab.AutoSize = True
        Me.incLab.Location = New System.Drawing.Point(35, 100)
        Me.incLab.Name = "incLab"
        Me.incLab.Size = New System.Drawing.Size(71, 15)
        Me.incLab.TabIndex = 19
        Me.incLab.Text = "Increment"
        '
        'absLab
        '
        Me.absLab.AutoSize = True
        Me.absLab.Location = New System.Drawing.Point(153, 100)
        Me.absLab.Name = "absLab"
        Me.absLab.Size = New System.Drawing.Size(62, 15)
        Me.absLab.TabIndex = 20
        Me.absLab.Text = "Absolute"
        '
        'focuserButton1
        '
        Me.focuserButton1.AutoSize = True
        Me.focuserButton1.Location = New System.Drawing.Point(331, 138)
        Me.focuserButton1.Name = "focuserButton1"
        Me.focuserButton1.Size = New System.Drawing.Size(14, 13)
        Me.focuserButton1.TabIndex = 21
        Me.focuserButton1.TabStop = True
        Me.focuserButton1.UseVisualStyleBackColor = True
        '
        'focuserButton2
        '
        Me.focuserButton2.AutoSize = True
        Me.focuserButton2.Location = New System.Drawing.Point(372, 138)
        Me.focuserButton2.Name = "focuserButton2"
        Me.focuserButton2.Size = New System.Drawing.Size(14, 13)
        Me.focuserButton2.TabIndex = 22
        Me.focuserButton2.TabStop = True
        Me.focuserButton2.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(329, 100)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 15)
        Me.Label3.TabIndex = 23
        Me.Label3.Text = "Focuser"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(328, 120)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(15, 15)
        Me.Label4.TabIndex = 24
        Me.Label4.Text = "1"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(371, 120)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(15, 15)
        Me.Label5.TabIndex = 25
        Me.Label5.Text = "2"
        '
        'MoveInBut
        '
        Me.MoveInBut.Location = New System.Drawing.Point(21, 204)
        Me.MoveInBut.Name = "MoveInBut"
        Me.MoveInBut.Size = New System.Drawing.Size(56, 39)
        Me.MoveInBut.TabIndex = 26
        Me.MoveInBut.Text = "Move In"
        Me.MoveInBut.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.MoveInBut.UseVisualStyleBackColor = True
        '
        'MoveOutBut
        '
        Me.MoveOutBut.Location = New System.Drawing.Point(77, 204)
        Me.MoveOutBut.Name = "MoveOutBut"
        Me.MoveOutBut.Size = New System.Drawing.Size(56, 39)
        Me.MoveOutBut.TabIndex = 27
        Me.MoveOutBut.Text = "Move Out"
        Me.MoveOutBut.UseVisualStyleBackColor = True
        '
        'OnTopChk
        '
        Me.OnTopChk.AutoSize = True
        Me.OnTopChk.Location = New System.Drawing.Point(307, 297)
        Me.OnTopChk.Name = "OnTopChk"
        Me.OnTopChk.Size = New System.Drawing.Size(103, 19)
        Me.OnTopChk.TabIndex = 29
        Me.OnTopChk.Text = "Stay On Top"
        Me.OnTopChk.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 10000
        '
        'SetTracking
        '
        Me.SetTracking.Location = New System.Drawing.Point(138, 249)
        Me.SetTracking.Name = "SetTracking"
        Me.SetTracking.Size = New System.Drawing.Size(104, 39)
        Me.SetTracking.TabIndex = 30
        Me.SetTracking.Text = "Tracking ON"
        Me.SetTracking.UseVisualStyleBackColor = True
        '
        'TrackingLab
        '
        Me.TrackingLab.AutoSize = True
        Me.TrackingLab.ForeColor = System.Drawing.Color.Red
        Me.TrackingLab.Location = New System.Drawing.Point(214, 74)
        Me.TrackingLab.Name = "TrackingLab"
        Me.TrackingLab.Size = New System.Drawing.Size(34, 15)
        Me.TrackingLab.TabIndex = 31
        Me.TrackingLab.Text = "TRK"
        '
        'UtilForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(443, 345)
        Me.Controls.Add(Me.TrackingLab)
        Me.Controls.Add(Me.SetTracking)
        Me.Controls.Add(Me.OnTopChk)
        Me.Controls.Add(Me.MoveOutBut)
        Me.Controls.Add(Me.MoveInBut)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.focuserButton2)
        Me.Controls.Add(Me.focuserButton1)
        Me.Controls.Add(Me.absLab)
        Me.Controls.Add(Me.incLab)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.mailLab)
        Me.Controls.Add(Me.wwwLab)
        Me.Controls.Add(Me.SetupBut)
        Me.Controls.Add(Me.TempLab)
        Me.Controls.Add(Me.MoveToBut)
        Me.Controls.Add(Me.StepOutBut)
        Me.Controls.Add(Me.StepInBut)
        Me.Controls.Add(Me.MoveToPosition)
        Me.Controls.Add(Me.MoveInOutVal)
        Me.Controls.Add(Me.TempTextBox)
        Me.Controls.Add(Me.DisconnectBut)
        Me.Controls.Add(Me.ConnectBut)
        Me.Controls.Add(Me.PositionTextBox)
        Me.Controls.Add(Me.PosLab)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximizeBox = False
        Me.Name = "UtilForm"
        Me.Text = "ZalbemexAstro Utilities V2.0.0.0"
        CType(Me.MoveInOutVal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MoveToPosition, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PosLab As System.Windows.Forms.Label
    Friend WithEvents PositionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ConnectBut As System.Windows.Forms.Button
    Friend WithEvents DisconnectBut As System.Windows.Forms.Button
    Friend WithEvents TempTextBox As System.Windows.Forms.TextBox
    Friend WithEvents MoveInOutVal As System.Windows.Forms.NumericUpDown
    Friend WithEvents MoveToPosition As System.Windows.Forms.NumericUpDown
    Friend WithEvents StepInBut As System.Windows.Forms.Button
    Friend WithEvents StepOutBut As System.Windows.Forms.Button
    Friend WithEvents MoveToBut As System.Windows.Forms.Button
    Friend WithEvents TempLab As System.Windows.Forms.Label
    Friend WithEvents SetupBut As System.Windows.Forms.Button
    Friend WithEvents wwwLab As System.Windows.Forms.Label
    Friend WithEvents mailLab As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents incLab As System.Windows.Forms.Label
    Friend WithEvents absLab As System.Windows.Forms.Label
    Friend WithEvents focuserButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents focuserButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents MoveInBut As System.Windows.Forms.Button
    Friend WithEvents MoveOutBut As System.Windows.Forms.Button
    Friend WithEvents OnTopChk As System.Windows.Forms.CheckBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents SetTracking As System.Windows.Forms.Button
    Friend WithEvents TrackingLab As System.Windows.Forms.Label

End Class
