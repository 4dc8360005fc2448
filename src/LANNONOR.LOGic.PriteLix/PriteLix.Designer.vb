<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PriteLix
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
        Me.PromptLine1 = New ComPortControls.PromptLine
        Me.PromptPort1 = New ComPortControls.PromptPort
        Me.SoundControls1 = New TorbeTo.SoundControls
        Me.Button1 = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(23, 219)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 21)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "PTT Port"
        '
        'PromptLine1
        '
        Me.PromptLine1.Location = New System.Drawing.Point(126, 231)
        Me.PromptLine1.Margin = New System.Windows.Forms.Padding(1)
        Me.PromptLine1.Name = "PromptLine1"
        Me.PromptLine1.Size = New System.Drawing.Size(66, 53)
        Me.PromptLine1.TabIndex = 2
        Me.PromptLine1.Value = CType(0, LANNONOR.ComPort.SerialLines)
        '
        'PromptPort1
        '
        Me.PromptPort1.AssignErrorToolTip = True
        Me.PromptPort1.AutoComplete = False
        Me.PromptPort1.BorderStyle = CType(0, vbAccelerator.Components.Controls.IconComboBox.DrawingStyle)
        Me.PromptPort1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.PromptPort1.DropDownHeight = 300
        Me.PromptPort1.DropDownWidth = 500
        Me.PromptPort1.FormattingEnabled = True
        Me.PromptPort1.FullRowSelect = True
        Me.PromptPort1.GridLines = False
        Me.PromptPort1.HighlightStyle = CType(0, vbAccelerator.Components.Controls.IconComboBox.DrawingStyle)
        Me.PromptPort1.ImageList = Nothing
        Me.PromptPort1.IndentationSize = 16
        Me.PromptPort1.IntegralHeight = False
        Me.PromptPort1.Location = New System.Drawing.Point(20, 243)
        Me.PromptPort1.Name = "PromptPort1"
        Me.PromptPort1.PortName = ""
        Me.PromptPort1.Size = New System.Drawing.Size(80, 21)
        Me.PromptPort1.TabIndex = 1
        Me.PromptPort1.TextBoxIcon = False
        Me.PromptPort1.ToolTipTitle = "Com port error"
        '
        'SoundControls1
        '
        Me.SoundControls1.BackColor = System.Drawing.SystemColors.Control
        Me.SoundControls1.BackgroundColor = -2147483633
        Me.SoundControls1.configFileName = ""
        Me.SoundControls1.ConfigSection = ""
        Me.SoundControls1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SoundControls1.ForegroundColor = -2147483630
        Me.SoundControls1.Location = New System.Drawing.Point(4, 5)
        Me.SoundControls1.Name = "SoundControls1"
        Me.SoundControls1.SetLANNONORSoundObj(Nothing)
        Me.SoundControls1.Size = New System.Drawing.Size(266, 205)
        Me.SoundControls1.TabIndex = 0
        '
        'Button1
        '
        Me.Button1.Image = My.Resources.Resources.db9_50
        Me.Button1.Location = New System.Drawing.Point(197, 238)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(60, 31)
        Me.Button1.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.Button1, "Show com port status")
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTip1.ToolTipTitle = "Voice Keyer PTT"
        '
        'PriteLix
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PromptLine1)
        Me.Controls.Add(Me.PromptPort1)
        Me.Controls.Add(Me.SoundControls1)
        Me.Name = "PriteLix"
        Me.Size = New System.Drawing.Size(273, 289)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SoundControls1 As TorbeTo.SoundControls
    Friend WithEvents PromptPort1 As ComPortControls.PromptPort
    Friend WithEvents PromptLine1 As ComPortControls.PromptLine
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
