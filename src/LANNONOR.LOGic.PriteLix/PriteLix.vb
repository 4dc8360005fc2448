''' <summary>
''' Keep these three strings identical to the constants below; the COM identity comes from this
''' attribute.
''' </summary>
<Global.Microsoft.VisualBasic.ComClass("e7a5dacb-f5ef-4e87-aff4-1a705377ca8f", "2d01c788-8aad-4368-b2b0-0ebf8bc695c4", "95558439-d9b0-426f-8532-339093810bbe")> _
Public Class PriteLix

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "e7a5dacb-f5ef-4e87-aff4-1a705377ca8f"
    Public Const InterfaceId As String = "2d01c788-8aad-4368-b2b0-0ebf8bc695c4"
    Public Const EventsId As String = "95558439-d9b0-426f-8532-339093810bbe"
#End Region

#Region "Class Factory and Server Registration"

    ' The following functions are used when the .NET control is to be
    ' hosted in a COM enviroment like Visual Basic 6.0.  
    '
    ' These functions are called when the control is registered.
    ' They add/subtract entries to/from the Windows Registry which 
    ' complete the unmanaged (COM) view of a .NET Windows Forms control.
    ' Call regasm.exe to create a type library for the assembly and register 
    ' the assembly at the same time.

    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never), System.Runtime.InteropServices.ComRegisterFunction()> _
    Private Shared Sub Register(ByVal t As Type)
        ComRegistration.RegisterControl(t)
    End Sub

    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never), System.Runtime.InteropServices.ComUnregisterFunction()> _
    Private Shared Sub Unregister(ByVal t As Type)
        ComRegistration.UnregisterControl(t)
    End Sub

#End Region

#Region "Events"
    ''' <summary>
    ''' Parameterless events are what COM hosts receive through the events interface, so the base
    ''' events are shadowed and forwarded.
    ''' </summary>
    Public Shadows Event Click()
    Public Shadows Event DblClick()
    Private Sub InteropUserControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        RaiseEvent Click()
    End Sub
    Private Sub InteropUserControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DoubleClick
        RaiseEvent DblClick()
    End Sub
#End Region

#Region "Default properties and methods"
    Public Overloads Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
        End Set
    End Property
    Public Overloads Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Enabled = Value
        End Set
    End Property


    ''' <summary>
    ''' COM hosts pass colors as OLE color integers, so both directions convert through the helper.
    ''' </summary>
    Public Overloads Property ForegroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.ForeColor)
        End Get
        Set(ByVal Value As Integer)
            MyBase.ForeColor = ActiveXControlHelpers.GetColorFromOleColor(Value)
        End Set
    End Property
    Public Overloads Property BackgroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.BackColor)
        End Get
        Set(ByVal Value As Integer)
            MyBase.BackColor = ActiveXControlHelpers.GetColorFromOleColor(Value)
        End Set
    End Property
    'Setting a background image is not supported for this interop control.
    Public Overrides Property BackgroundImage() As System.Drawing.Image
        Get
            Return Nothing
        End Get
        Set(ByVal Value As System.Drawing.Image)
            ' The base image is always cleared, so the getter can always return Nothing.
            If Not Value Is Nothing Then
                MsgBox("Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.", MsgBoxStyle.Information)
            End If
            MyBase.BackgroundImage = Nothing
        End Set
    End Property

    Public Overrides Sub Refresh()
        MyBase.Refresh()
    End Sub
#End Region

#Region "Focus Handling"
    Private Sub UserControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        ActiveXControlHelpers.HandleFocus(Me)
    End Sub
#End Region

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Forms Form Designer.
        InitializeComponent()

        'you must call this. OnCreateControl is a protected method of Control.
        Me.OnCreateControl()

    End Sub

#Region "Focus handling workarounds"
    <System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.LinkDemand, Flags:=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> _
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        Const WM_SETFOCUS As Integer = 7
        Const WM_PARENTNOTIFY As Integer = 528
        Const WM_DESTROY As Integer = 2
        Const WM_LBUTTONDOWN As Integer = 513
        Const WM_RBUTTONDOWN As Integer = 516

        ' Raising Enter here lets Enter fire when the host hands focus to this window.
        If m.Msg = WM_SETFOCUS Then
            Me.OnEnter(New System.EventArgs)
        ElseIf m.Msg = WM_PARENTNOTIFY AndAlso (m.WParam.ToInt32 = WM_LBUTTONDOWN OrElse m.WParam.ToInt32 = WM_RBUTTONDOWN) Then
            If Not Me.ContainsFocus Then
                Me.OnEnter(New System.EventArgs)
            End If
        ElseIf m.Msg = WM_DESTROY AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing Then
            'this should slightly mitigate points at which we're not catching a cleanup.
            Dispose()
        End If
        ' Every message still reaches the base handler; the branches above only add events.
        MyBase.WndProc(m)
    End Sub
#End Region

#Region "Validation Helpers"
    Private Sub InteropUserControl_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles MyBase.ControlAdded
        ActiveXControlHelpers.WireUpHandlers(e.Control, AddressOf ValidationHandler)
    End Sub
    ''' <summary>
    ''' This runs for every child control; it leaves early while focus is still inside, so moving
    ''' between children raises no Leave or Validating.
    ''' </summary>
    Friend Overloads Sub ValidationHandler(ByVal sender As Object, ByVal e As EventArgs)
        'Control Validation steps can be used in a few different controls when the 
        'ActiveX is in process and there is a valid sublying .Net control.  

        If Me.ContainsFocus Then Exit Sub
        Me.OnLeave(e)
        If Me.CausesValidation Then

            Dim ev As New System.ComponentModel.CancelEventArgs

            Me.OnValidating(ev)
            ' A cancelled validation sends focus back to the active child and skips Validated.
            If ev.Cancel AndAlso Not Me.ActiveControl Is Nothing Then
                Me.ActiveControl.Focus()

            Else
                Me.OnValidated(e)
            End If

        End If

    End Sub

#End Region


#Region "    Specific members for other properites and methods of this control"
    Public Event MoreChanged()
    <ComponentModel.DefaultValue(False)> Public Property More() As Boolean
        Get
            More = _More
        End Get
        Set(ByVal value As Boolean)
            _More = value
            Me.SoundControls1.More = _More
            RaiseEvent MoreChanged()
        End Set
    End Property

    ''' <summary>
    ''' Starts False to match the DefaultValue attribute on More.
    ''' </summary>
    Private _More = False

    <ComponentModel.Browsable(False), _
    ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property LANNONORSoundPTTObj As Object
        Get
            Return Me.SoundControls1.LANNONORSoundObj
        End Get
    End Property

    Public Sub SetLANNONORSoundPTTObj(ByVal value As Object)
        Me.SoundControls1.SetLANNONORSoundObj(value)
    End Sub

    ''' <summary>
    ''' File name and section are passed to this object only in init, so changing them after init
    ''' does not move where settings are read or written.
    ''' </summary>
    Dim config As New SoundControlsPTTConfig
    Private _ConfigFileName As String = ""
    Public Property configFileName As String
        Get
            Return _ConfigFileName
        End Get
        Set(ByVal value As String)
            _ConfigFileName = value
            Me.SoundControls1.configFileName = value
        End Set
    End Property

    Private _ConfigSection = ""
    Public Property ConfigSection As String
        Get
            Return _ConfigSection
        End Get
        Set(ByVal value As String)
            _ConfigSection = value
            Me.SoundControls1.ConfigSection = value
        End Set
    End Property

    ''' <summary>
    ''' Set configFileName, ConfigSection and the sound object before calling this, or the saved
    ''' port never reaches the sound engine at startup.
    ''' </summary>
    Public Sub init()
        Dim pool As New LANNONOR.ComPort.Pool
        pool.LoadPortInfo()
        SoundControls1.init()
        ' The sound controls hand their saved volume and device to the sound object when it is
        ' set, so the object set before init is handed over again now that they are read.
        SoundControls1.SetLANNONORSoundObj(SoundControls1.LANNONORSoundObj)
        config.SetConfigurationFileName(_ConfigFileName)
        config.SetConfigurationSection(_ConfigSection)
        config.ReadKeysFromConfig()
        PromptPort1.PortName = config.PortName
        PromptLine1.Value = config.Line
        ' Pushes the loaded port and line to the sound object straight away.
        SetPort()
    End Sub

#Region "Internals"
    ''' <summary>
    ''' Does nothing until a sound object is set; a later selection change or init applies the
    ''' choice.
    ''' </summary>
    Private Sub SetPort()
        If Not (Me.SoundControls1.LANNONORSoundObj Is Nothing) Then
            With Me.SoundControls1.LANNONORSoundObj
                ' The sound object is typed Object, so Setup is resolved only at run time.
                .Setup(PromptPort1.PortName, PromptLine1.Value)
            End With
        End If
    End Sub

    Private Sub SoundControls1_MoreChanged() Handles SoundControls1.MoreChanged
        _More = Me.SoundControls1.More
        If Me.SoundControls1.More = True Then
            ' 289 is the full designed height, which shows the PTT row.
            Me.Height = 289
        Else
            ' Shrinks to the bottom of the sound controls, e.g. Top 5 + Height 205 = 210, which
            ' hides the port controls placed from y 219 down.
            Me.Height = Me.SoundControls1.Height + Me.SoundControls1.Top
        End If
        RaiseEvent MoreChanged()
    End Sub

    Public Sub ToolTipDestroy()
        PromptPort1.ToolTip.Destroy()
    End Sub

    Public Sub TooltipDestroyIfMinDisplayTimeElapsed()
        PromptPort1.ToolTip.DestroyIfMinDisplayTimeElapsed()
    End Sub
#End Region
#End Region



    Private Sub PriteLix_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' Moving over the control clears the port error tooltip once it has been shown long
        ' enough.
        PromptPort1.ToolTip.DestroyIfMinDisplayTimeElapsed()
    End Sub

    Private Overloads Sub Dispose()
        config.PortName = PromptPort1.PortName
        config.Line = PromptLine1.Value
        config.WriteKeysToConfig()
        MyBase.Dispose()
    End Sub
    Private Sub PromptPort1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PromptPort1.SelectionChanged
        SetPort()
    End Sub
    Private Sub PromptLine1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PromptLine1.SelectionChanged
        SetPort()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim PortStatus As New LANNONOR.ComPort.PortUsersDisplayForm
        PortStatus.ShowDialog()
        PortStatus.Dispose()
    End Sub

    Private Sub PriteLix_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
