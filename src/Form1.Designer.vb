Partial Class Form1
	Inherits System.Windows.Forms.Form
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmbInputDevice = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmbInputChannel = New System.Windows.Forms.ComboBox
        Me.btnStartProcessing = New System.Windows.Forms.Button
        Me.btnStopProcessing = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblBPM = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblVU = New System.Windows.Forms.Label
        Me.cmbMidiOutputDevice = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 14)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Input Device"
        '
        'cmbInputDevice
        '
        Me.cmbInputDevice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbInputDevice.FormattingEnabled = True
        Me.cmbInputDevice.Location = New System.Drawing.Point(12, 26)
        Me.cmbInputDevice.Name = "cmbInputDevice"
        Me.cmbInputDevice.Size = New System.Drawing.Size(278, 22)
        Me.cmbInputDevice.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 51)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 14)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Input Channel"
        '
        'cmbInputChannel
        '
        Me.cmbInputChannel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbInputChannel.FormattingEnabled = True
        Me.cmbInputChannel.Location = New System.Drawing.Point(12, 68)
        Me.cmbInputChannel.Name = "cmbInputChannel"
        Me.cmbInputChannel.Size = New System.Drawing.Size(278, 22)
        Me.cmbInputChannel.TabIndex = 3
        Me.cmbInputChannel.Text = "0/1"
        '
        'btnStartProcessing
        '
        Me.btnStartProcessing.Location = New System.Drawing.Point(12, 152)
        Me.btnStartProcessing.Name = "btnStartProcessing"
        Me.btnStartProcessing.Size = New System.Drawing.Size(111, 30)
        Me.btnStartProcessing.TabIndex = 4
        Me.btnStartProcessing.Text = "Start Processing"
        '
        'btnStopProcessing
        '
        Me.btnStopProcessing.Enabled = False
        Me.btnStopProcessing.Location = New System.Drawing.Point(129, 152)
        Me.btnStopProcessing.Name = "btnStopProcessing"
        Me.btnStopProcessing.Size = New System.Drawing.Size(111, 30)
        Me.btnStopProcessing.TabIndex = 5
        Me.btnStopProcessing.Text = "Stop Processing"
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(11, 200)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(66, 14)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Current BPM:"
        '
        'lblBPM
        '
        Me.lblBPM.AutoSize = True
        Me.lblBPM.Location = New System.Drawing.Point(83, 200)
        Me.lblBPM.Name = "lblBPM"
        Me.lblBPM.Size = New System.Drawing.Size(54, 14)
        Me.lblBPM.TabIndex = 7
        Me.lblBPM.Text = "000.0 BPM"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(11, 224)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(60, 14)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Current VU:"
        '
        'lblVU
        '
        Me.lblVU.AutoSize = True
        Me.lblVU.Location = New System.Drawing.Point(83, 224)
        Me.lblVU.Name = "lblVU"
        Me.lblVU.Size = New System.Drawing.Size(34, 14)
        Me.lblVU.TabIndex = 9
        Me.lblVU.Text = "00.0%"
        '
        'cmbMidiOutputDevice
        '
        Me.cmbMidiOutputDevice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbMidiOutputDevice.FormattingEnabled = True
        Me.cmbMidiOutputDevice.Location = New System.Drawing.Point(12, 110)
        Me.cmbMidiOutputDevice.Name = "cmbMidiOutputDevice"
        Me.cmbMidiOutputDevice.Size = New System.Drawing.Size(278, 22)
        Me.cmbMidiOutputDevice.TabIndex = 11
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 93)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(92, 14)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Midi Output Device"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(302, 255)
        Me.Controls.Add(Me.cmbMidiOutputDevice)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblVU)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblBPM)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnStopProcessing)
        Me.Controls.Add(Me.btnStartProcessing)
        Me.Controls.Add(Me.cmbInputChannel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmbInputDevice)
        Me.Controls.Add(Me.Label1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "Form1"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "lanriBex BPM to Midi Utility"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents cmbInputDevice As System.Windows.Forms.ComboBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents cmbInputChannel As System.Windows.Forms.ComboBox
	Friend WithEvents btnStartProcessing As System.Windows.Forms.Button
	Friend WithEvents btnStopProcessing As System.Windows.Forms.Button
	Friend WithEvents Timer1 As System.Windows.Forms.Timer
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents lblBPM As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblVU As System.Windows.Forms.Label
    Friend WithEvents cmbMidiOutputDevice As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
End Class
