<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SoundControls
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.TrackBarPan = New System.Windows.Forms.TrackBar
        Me.Label_L = New System.Windows.Forms.Label
        Me.Label_R = New System.Windows.Forms.Label
        Me.Label_Balance = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.comboboxDevice = New System.Windows.Forms.ComboBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.TrackBarVolume = New System.Windows.Forms.TrackBar
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkMoreLess = New System.Windows.Forms.CheckBox
        Me.chkMute = New System.Windows.Forms.CheckBox
        Me.btnCenter = New System.Windows.Forms.Button
        Me.btnSkip = New System.Windows.Forms.Button
        Me.btnPausePlay = New System.Windows.Forms.Button
        Me.btnDump = New System.Windows.Forms.Button
        CType(Me.TrackBarPan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrackBarVolume, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TrackBarPan
        '
        Me.TrackBarPan.AutoSize = False
        Me.TrackBarPan.Location = New System.Drawing.Point(3, 106)
        Me.TrackBarPan.Margin = New System.Windows.Forms.Padding(0)
        Me.TrackBarPan.Maximum = 100
        Me.TrackBarPan.Minimum = -100
        Me.TrackBarPan.Name = "TrackBarPan"
        Me.TrackBarPan.Size = New System.Drawing.Size(258, 30)
        Me.TrackBarPan.TabIndex = 4
        Me.TrackBarPan.TickFrequency = 10
        '
        'Label_L
        '
        Me.Label_L.BackColor = System.Drawing.Color.Transparent
        Me.Label_L.Location = New System.Drawing.Point(9, 91)
        Me.Label_L.Name = "Label_L"
        Me.Label_L.Size = New System.Drawing.Size(75, 13)
        Me.Label_L.TabIndex = 3
        Me.Label_L.Text = "L"
        '
        'Label_R
        '
        Me.Label_R.AutoSize = True
        Me.Label_R.BackColor = System.Drawing.Color.Transparent
        Me.Label_R.Location = New System.Drawing.Point(237, 91)
        Me.Label_R.Name = "Label_R"
        Me.Label_R.Size = New System.Drawing.Size(15, 13)
        Me.Label_R.TabIndex = 4
        Me.Label_R.Text = "R"
        '
        'Label_Balance
        '
        Me.Label_Balance.BackColor = System.Drawing.SystemColors.Control
        Me.Label_Balance.Location = New System.Drawing.Point(113, 90)
        Me.Label_Balance.Name = "Label_Balance"
        Me.Label_Balance.Size = New System.Drawing.Size(71, 13)
        Me.Label_Balance.TabIndex = 4
        Me.Label_Balance.Text = "Balance "
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(225, 33)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(39, 13)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "100%  "
        '
        'comboboxDevice
        '
        Me.comboboxDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboboxDevice.DropDownWidth = 202
        Me.comboboxDevice.Location = New System.Drawing.Point(4, 158)
        Me.comboboxDevice.Name = "comboboxDevice"
        Me.comboboxDevice.Size = New System.Drawing.Size(257, 21)
        Me.comboboxDevice.TabIndex = 7
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(114, 33)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(70, 13)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "Volume"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(15, 33)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(30, 13)
        Me.Label8.TabIndex = 11
        Me.Label8.Text = "0%   "
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(15, 138)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(50, 13)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Device   "
        '
        'TrackBarVolume
        '
        Me.TrackBarVolume.AutoSize = False
        Me.TrackBarVolume.Location = New System.Drawing.Point(3, 48)
        Me.TrackBarVolume.Margin = New System.Windows.Forms.Padding(0)
        Me.TrackBarVolume.Maximum = 100
        Me.TrackBarVolume.Name = "TrackBarVolume"
        Me.TrackBarVolume.Size = New System.Drawing.Size(258, 30)
        Me.TrackBarVolume.TabIndex = 3
        Me.TrackBarVolume.TickFrequency = 10
        Me.TrackBarVolume.Value = 70
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ShowAlways = True
        '
        'chkMoreLess
        '
        Me.chkMoreLess.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkMoreLess.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkMoreLess.Image = My.Resources.SoundControlResource.up
        Me.chkMoreLess.Location = New System.Drawing.Point(236, 184)
        Me.chkMoreLess.Name = "chkMoreLess"
        Me.chkMoreLess.Size = New System.Drawing.Size(25, 17)
        Me.chkMoreLess.TabIndex = 19
        Me.ToolTip1.SetToolTip(Me.chkMoreLess, "Show/Hide Balance and Device controls")
        Me.chkMoreLess.UseVisualStyleBackColor = True
        '
        'chkMute
        '
        Me.chkMute.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkMute.AutoSize = True
        Me.chkMute.Image = My.Resources.SoundControlResource.Speaker18
        Me.chkMute.Location = New System.Drawing.Point(40, 28)
        Me.chkMute.Name = "chkMute"
        Me.chkMute.Size = New System.Drawing.Size(30, 24)
        Me.chkMute.TabIndex = 18
        Me.ToolTip1.SetToolTip(Me.chkMute, "Mute/Unmute")
        Me.chkMute.UseVisualStyleBackColor = True
        '
        'btnCenter
        '
        Me.btnCenter.FlatAppearance.BorderSize = 0
        Me.btnCenter.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.btnCenter.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.btnCenter.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCenter.Image = My.Resources.SoundControlResource.vline15
        Me.btnCenter.Location = New System.Drawing.Point(121, 129)
        Me.btnCenter.Name = "btnCenter"
        Me.btnCenter.Size = New System.Drawing.Size(23, 24)
        Me.btnCenter.TabIndex = 17
        Me.btnCenter.Text = " "
        Me.ToolTip1.SetToolTip(Me.btnCenter, "Click to center")
        Me.btnCenter.UseVisualStyleBackColor = True
        '
        'btnSkip
        '
        Me.btnSkip.Enabled = False
        Me.btnSkip.Image = My.Resources.SoundControlResource.SkipFwd
        Me.btnSkip.Location = New System.Drawing.Point(50, 3)
        Me.btnSkip.Name = "btnSkip"
        Me.btnSkip.Size = New System.Drawing.Size(27, 22)
        Me.btnSkip.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.btnSkip, "Skip current sound and start playing the next one if any")
        Me.btnSkip.UseVisualStyleBackColor = True
        '
        'btnPausePlay
        '
        Me.btnPausePlay.Enabled = False
        Me.btnPausePlay.Image = My.Resources.SoundControlResource.pause
        Me.btnPausePlay.Location = New System.Drawing.Point(94, 3)
        Me.btnPausePlay.Name = "btnPausePlay"
        Me.btnPausePlay.Size = New System.Drawing.Size(27, 22)
        Me.btnPausePlay.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.btnPausePlay, "Pause/Play")
        Me.btnPausePlay.UseVisualStyleBackColor = True
        '
        'btnDump
        '
        Me.btnDump.Enabled = False
        Me.btnDump.Image = My.Resources.SoundControlResource._stop
        Me.btnDump.Location = New System.Drawing.Point(7, 3)
        Me.btnDump.Name = "btnDump"
        Me.btnDump.Size = New System.Drawing.Size(27, 22)
        Me.btnDump.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.btnDump, "Stop playing and clear all sounds from queue")
        Me.btnDump.UseVisualStyleBackColor = True
        '
        'SoundControls
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.chkMute)
        Me.Controls.Add(Me.chkMoreLess)
        Me.Controls.Add(Me.btnCenter)
        Me.Controls.Add(Me.btnSkip)
        Me.Controls.Add(Me.btnPausePlay)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.comboboxDevice)
        Me.Controls.Add(Me.btnDump)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label_Balance)
        Me.Controls.Add(Me.Label_R)
        Me.Controls.Add(Me.Label_L)
        Me.Controls.Add(Me.TrackBarVolume)
        Me.Controls.Add(Me.TrackBarPan)
        Me.Name = "SoundControls"
        Me.Size = New System.Drawing.Size(266, 205)
        CType(Me.TrackBarPan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrackBarVolume, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TrackBarVolume As System.Windows.Forms.TrackBar
    Friend WithEvents TrackBarPan As System.Windows.Forms.TrackBar
    Friend WithEvents Label_L As System.Windows.Forms.Label
    Friend WithEvents Label_R As System.Windows.Forms.Label
    Friend WithEvents Label_Balance As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnDump As System.Windows.Forms.Button
    Private WithEvents comboboxDevice As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnPausePlay As System.Windows.Forms.Button
    Friend WithEvents btnSkip As System.Windows.Forms.Button
    Friend WithEvents btnCenter As System.Windows.Forms.Button
    Friend WithEvents chkMute As System.Windows.Forms.CheckBox
    Friend WithEvents chkMoreLess As System.Windows.Forms.CheckBox

End Class
