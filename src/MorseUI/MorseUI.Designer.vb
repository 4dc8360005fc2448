<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MorseUI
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.btnCenter = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.spnFansworthWPM = New LANNONORWindowsControls.TrackBarSpinner
        Me.spnFarnsworthPercent = New LANNONORWindowsControls.TrackBarSpinner
        Me.spnWeight = New LANNONORWindowsControls.TrackBarSpinner
        Me.spnWPM = New LANNONORWindowsControls.TrackBarSpinner
        Me.spnPitch = New LANNONORWindowsControls.TrackBarSpinner
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label1.Location = New System.Drawing.Point(249, 70)
        Me.Label1.Margin = New System.Windows.Forms.Padding(0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Hz"
        '
        'Label2
        '
        Me.Label2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label2.Location = New System.Drawing.Point(250, 18)
        Me.Label2.Margin = New System.Windows.Forms.Padding(0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "WPM"
        '
        'Label3
        '
        Me.Label3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label3.Location = New System.Drawing.Point(250, 117)
        Me.Label3.Margin = New System.Windows.Forms.Padding(0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Weight"
        '
        'Label4
        '
        Me.Label4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label4.Location = New System.Drawing.Point(83, 162)
        Me.Label4.Margin = New System.Windows.Forms.Padding(0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(77, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Farnsworth"
        '
        'Label5
        '
        Me.Label5.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label5.Location = New System.Drawing.Point(249, 186)
        Me.Label5.Margin = New System.Windows.Forms.Padding(0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(35, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "%"
        '
        'Label6
        '
        Me.Label6.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label6.Location = New System.Drawing.Point(252, 237)
        Me.Label6.Margin = New System.Windows.Forms.Padding(0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(39, 13)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "WPM"
        '
        'btnCenter
        '
        Me.btnCenter.FlatAppearance.BorderSize = 0
        Me.btnCenter.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.btnCenter.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.btnCenter.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCenter.Image = My.Resources.Resources.vline15
        Me.btnCenter.Location = New System.Drawing.Point(60, 131)
        Me.btnCenter.Name = "btnCenter"
        Me.btnCenter.Size = New System.Drawing.Size(23, 24)
        Me.btnCenter.TabIndex = 18
        Me.btnCenter.Text = " "
        Me.ToolTip1.SetToolTip(Me.btnCenter, "Click to zero Weight")
        Me.btnCenter.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ShowAlways = True
        Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        '
        'spnFansworthWPM
        '
        Me.spnFansworthWPM.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnFansworthWPM.LabelPercent = False
        Me.spnFansworthWPM.Location = New System.Drawing.Point(6, 222)
        Me.spnFansworthWPM.Margin = New System.Windows.Forms.Padding(0)
        Me.spnFansworthWPM.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.spnFansworthWPM.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.spnFansworthWPM.Name = "spnFansworthWPM"
        Me.spnFansworthWPM.Size = New System.Drawing.Size(243, 53)
        Me.spnFansworthWPM.TabIndex = 9
        Me.spnFansworthWPM.TickFrequency = 5
        Me.spnFansworthWPM.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'spnFarnsworthPercent
        '
        Me.spnFarnsworthPercent.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnFarnsworthPercent.LabelPercent = True
        Me.spnFarnsworthPercent.Location = New System.Drawing.Point(6, 171)
        Me.spnFarnsworthPercent.Margin = New System.Windows.Forms.Padding(0)
        Me.spnFarnsworthPercent.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.spnFarnsworthPercent.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.spnFarnsworthPercent.Name = "spnFarnsworthPercent"
        Me.spnFarnsworthPercent.Size = New System.Drawing.Size(243, 53)
        Me.spnFarnsworthPercent.TabIndex = 8
        Me.spnFarnsworthPercent.TickFrequency = 10
        Me.spnFarnsworthPercent.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'spnWeight
        '
        Me.spnWeight.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnWeight.LabelPercent = True
        Me.spnWeight.Location = New System.Drawing.Point(3, 102)
        Me.spnWeight.Margin = New System.Windows.Forms.Padding(0)
        Me.spnWeight.Maximum = New Decimal(New Integer() {90, 0, 0, 0})
        Me.spnWeight.Minimum = New Decimal(New Integer() {50, 0, 0, -2147483648})
        Me.spnWeight.Name = "spnWeight"
        Me.spnWeight.Size = New System.Drawing.Size(243, 53)
        Me.spnWeight.TabIndex = 6
        Me.spnWeight.TickFrequency = 10
        Me.spnWeight.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'spnWPM
        '
        Me.spnWPM.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnWPM.LabelPercent = False
        Me.spnWPM.Location = New System.Drawing.Point(4, 3)
        Me.spnWPM.Margin = New System.Windows.Forms.Padding(0)
        Me.spnWPM.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.spnWPM.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.spnWPM.Name = "spnWPM"
        Me.spnWPM.Size = New System.Drawing.Size(243, 55)
        Me.spnWPM.TabIndex = 3
        Me.spnWPM.TickFrequency = 5
        Me.spnWPM.Value = New Decimal(New Integer() {15, 0, 0, 0})
        '
        'spnPitch
        '
        Me.spnPitch.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.spnPitch.LabelPercent = False
        Me.spnPitch.Location = New System.Drawing.Point(3, 51)
        Me.spnPitch.Margin = New System.Windows.Forms.Padding(0)
        Me.spnPitch.Maximum = New Decimal(New Integer() {2000, 0, 0, 0})
        Me.spnPitch.Minimum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.spnPitch.Name = "spnPitch"
        Me.spnPitch.Size = New System.Drawing.Size(243, 53)
        Me.spnPitch.TabIndex = 2
        Me.spnPitch.TickFrequency = 100
        Me.spnPitch.Value = New Decimal(New Integer() {750, 0, 0, 0})
        '
        'MorseUI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnCenter)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.spnFansworthWPM)
        Me.Controls.Add(Me.spnFarnsworthPercent)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.spnWeight)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.spnWPM)
        Me.Controls.Add(Me.spnPitch)
        Me.Name = "MorseUI"
        Me.Size = New System.Drawing.Size(300, 277)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents spnPitch As LANNONORWindowsControls.TrackBarSpinner
    Friend WithEvents spnWPM As LANNONORWindowsControls.TrackBarSpinner
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents spnWeight As LANNONORWindowsControls.TrackBarSpinner
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents spnFarnsworthPercent As LANNONORWindowsControls.TrackBarSpinner
    Friend WithEvents spnFansworthWPM As LANNONORWindowsControls.TrackBarSpinner
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnCenter As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
