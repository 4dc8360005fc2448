' A Windows Forms user control, exposed to COM, that gives a host volume, pan, mute, output-device
' and queue-transport controls for an attached PlayQueue. The host assigns the PlayQueue through
' LANNONORSoundObj or SetLANNONORSoundObj, sets configFileName and ConfigSection, then calls init,
' which registers for device-interface notifications and loads the saved volume and pan. Slider,
' button and combo handlers forward user actions to the PlayQueue, and its four queue events are
' wired to handlers on the oev object. SoundEvent maps status strings to button states and
' re-raises them as StatusChanged. WndProc flags device arrivals and removals so the device list
' is rebuilt on the next mouse-down in the combo, and window destruction runs the private Dispose,
' which unregisters, detaches and saves settings.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports LANNONOR.Sound
Imports LANNONOR.Config
<ComClass("dc8a8456-e921-489f-8bd6-15a0279b72eb", "fba8638f-265a-46d5-a3e5-c2aa4ae8a5bf", "75e6ff3d-5a87-43a5-b97c-391c73117b58")> _
Partial Public Class SoundControls
    Inherits System.Windows.Forms.UserControl

    ' These GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "dc8a8456-e921-489f-8bd6-15a0279b72eb"
    Public Const InterfaceId As String = "fba8638f-265a-46d5-a3e5-c2aa4ae8a5bf"
    Public Const EventsId As String = "75e6ff3d-5a87-43a5-b97c-391c73117b58"

#Region "COM registration"
    ''' <summary>
    ''' Runs when the assembly is registered for COM and hands the type to
    ''' ComRegistration.RegisterControl.
    ''' </summary>
    <ComRegisterFunction(), EditorBrowsable(EditorBrowsableState.Never)> _
    Private Shared Sub Register(ByVal t As Type)
        ComRegistration.RegisterControl(t)
    End Sub

    ''' <summary>
    ''' The counterpart of Register, run when the assembly is unregistered for COM.
    ''' </summary>
    <ComUnregisterFunction(), EditorBrowsable(EditorBrowsableState.Never)> _
    Private Shared Sub Unregister(ByVal t As Type)
        ComRegistration.UnregisterControl(t)
    End Sub
#End Region

    ' Events
    Public Event Click()

    Public Event DblClick()

#Region "routines that the designer needs to successfully manage the usercontrol"
    ''' <summary>
    ''' Click and DblClick are re-raised from the base control's Click and DoubleClick, so COM
    ''' clients get them as events of this class.
    ''' </summary>
    Private Sub InteropUserControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        RaiseEvent Click()
    End Sub

    Private Sub InteropUserControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DoubleClick
        RaiseEvent DblClick()
    End Sub



    ' Properties

    Public Shadows Property Visible() As Boolean
        Get
            ' Visible and Enabled are redeclared with Shadows so they become members of this
            ' class's COM interface; both only pass through to the base control.
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
        End Set
    End Property

    Public Shadows Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' COM hosts pass colors as OLE color integers, so ForegroundColor and BackgroundColor convert
    ''' to and from ForeColor and BackColor with ActiveXControlHelpers on every get and set.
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

    ''' <summary>
    ''' Reading always returns Nothing. Setting a non-null image shows a message, and the base image
    ''' is cleared whatever value was given.
    ''' </summary>
    Public Overrides Property BackgroundImage() As System.Drawing.Image
        Get
            Return Nothing
        End Get
        Set(ByVal Value As System.Drawing.Image)
            If Not Value Is Nothing Then
                MsgBox("Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.", MsgBoxStyle.Information)
            End If

            MyBase.BackgroundImage = Nothing
        End Set
    End Property

    Public Overloads Overrides Sub Refresh()
        MyBase.Refresh()
    End Sub

#End Region

#Region "fix keyboard handling if the usercontrol is hosted by activex container"
    Private Sub UserControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        HandleFocus(Me)
    End Sub

#End Region


    ''' <summary>
    ''' Holds what RegisterDeviceNotification returned in init. It is zero if init never ran or
    ''' registration failed, and Dispose passes it to UnregisterDeviceNotification.
    ''' </summary>
    Private deviceNotificationHandle As IntPtr

    ''' <summary>
    ''' Receives the PlayQueue's four queue events while a PlayQueue is attached; init gives it a
    ''' reference back to this control through oControl.
    ''' </summary>
    Public oev As New EV

    Dim config As New SoundControlsConfig
    ''' <summary>
    ''' The height used when More is true. When More is false, the height is cut to just above
    ''' TrackBarPan instead.
    ''' </summary>
    Private DesignHeight As Int32 = 205

    ''' <summary>
    ''' Set only by loadSetup. saveSetup does nothing while it is False, so disposing a control
    ''' whose init never ran writes nothing to the configuration.
    ''' </summary>
    Private IsConfigRead As Boolean = False
    ''' <summary>
    ''' Set by WndProc on device arrival or removal and cleared by comboboxDevice_MouseDown after
    ''' the list is rebuilt.
    ''' </summary>
    Public NeedToRebuildCombo As Boolean = False

    Public Sub New()
        InitializeComponent()
        OnCreateControl()
    End Sub


    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.LinkDemand, Flags:=Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> _
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Every message falls through to MyBase.WndProc at the end; the cases below only add work
        ' before the default processing.
        Const WM_PARENTNOTIFY As Integer = &H210
        Const WM_LBUTTONDOWN As Integer = &H201
        Const WM_RBUTTONDOWN As Integer = &H204
        Select Case m.Msg
            ' Focus set by a hosting container is turned into an Enter event, which the control
            ' would otherwise not raise.
            Case WM_SETFOCUS
                MyBase.OnEnter(New EventArgs())

            Case WM_PARENTNOTIFY
                ' A left or right click on a child window raises Enter, unless focus is already
                ' inside this control and Enter has already happened.
                If m.WParam.ToInt32 = WM_LBUTTONDOWN OrElse m.WParam.ToInt32 = WM_RBUTTONDOWN Then
                    If Me.ContainsFocus = False Then ' If Me.ContainsFocus is true, then the control has already been entered
                        MyBase.OnEnter(New EventArgs())
                    End If

                End If
            Case WM_DEVICECHANGE
                If m.WParam = DBT_DEVICEARRIVAL OrElse m.WParam = DBT_DEVICEREMOVECOMPLETE Then

                    ' The broadcast header begins with a 4-byte size, so the Int32 at offset 4 is
                    ' the device type being reported.
                    Dim iType As Integer = Runtime.InteropServices.Marshal.ReadInt32(m.LParam, 4)
                    If iType = DBT_DEVTYP_DEVICEINTERFACE Then
                        'We are coming or going
                        Dim DevBroadcastDeviceInterface As New DEV_BROADCAST_DEVICEINTERFACE
                        DevBroadcastDeviceInterface = DirectCast(Marshal.PtrToStructure(m.LParam, GetType(DEV_BROADCAST_DEVICEINTERFACE)), DEV_BROADCAST_DEVICEINTERFACE)
                        ' Only a flag is set here. The combo is rebuilt on the next mouse-down in
                        ' it, not while the message is being handled.
                        NeedToRebuildCombo = True
                    End If
                End If


            ' When More is already true as the window is created, the More/Less toggle is hidden,
            ' as init also does.
            Case WM_CREATE
                If _More Then
                    chkMoreLess.Visible = False
                End If

            Case WM_DESTROY
                ' Dispose here resolves to the private overload below, so destroying the window
                ' also unregisters notifications, detaches handlers and saves settings. The guard
                ' stops a second run while disposal is already under way.
                If Not IsDisposed AndAlso Not Disposing Then
                    Me.Dispose()
                End If

        End Select

        MyBase.WndProc(m)

    End Sub

    Private Sub InteropUserControl_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles MyBase.ControlAdded
        ' Each child control added is passed to WireUpHandlers together with ValidationHandler.
        WireUpHandlers(e.Control, AddressOf ValidationHandler)
    End Sub

    ''' <summary>
    ''' Runs the Leave and validation sequence for the whole control only once focus has left every
    ''' child. If Validating is cancelled and a child is active, focus returns to that child;
    ''' otherwise Validated is raised, including a cancel with no active child.
    ''' </summary>
    Friend Sub ValidationHandler(ByVal sender As Object, ByVal e As EventArgs)
        ' if the focus is still on one of the embedded control then don't validate
        If Me.ContainsFocus Then
            Return
        End If

        MyBase.OnLeave(e)

        If MyBase.CausesValidation Then
            'Create a cancelable validate event.
            Dim ValidateEvent As New CancelEventArgs
            MyBase.OnValidating(ValidateEvent)

            If ValidateEvent.Cancel AndAlso MyBase.ActiveControl IsNot Nothing Then
                'Sets focus back to the aforementioned control if validation fails
                MyBase.ActiveControl.Focus()
            Else
                MyBase.OnValidated(e)
            End If
        End If
    End Sub


#Region "SoundControls Public properties"

    ''' <summary>
    ''' Read only by loadSetup, so it must be set before init for the settings to come from the
    ''' intended file.
    ''' </summary>
    Private _ConfigFileName As String = ""
    Public Property configFileName() As String
        Get
            Return _ConfigFileName
        End Get
        Set(ByVal value As String)
            _ConfigFileName = value
        End Set
    End Property

    Private _ConfigSection = ""
    Public Property ConfigSection() As String
        Get
            Return _ConfigSection
        End Get
        Set(ByVal value As String)
            _ConfigSection = value
        End Set
    End Property

    Private _More = False
    <System.ComponentModel.DefaultValue(False)> _
    Public Property More() As Boolean
        Get
            Return _More
        End Get
        Set(ByVal value As Boolean)
            ' Example: if TrackBarPan.Top is 120, More = False sets Height to 119, which hides the
            ' pan row and balance labels; More = True restores a height of 205. MoreChanged is
            ' raised after the layout change.
            _More = value
            Label_Balance.Visible = _More
            Label_R.Visible = _More
            Label_L.Visible = _More
            If _More Then
                Me.Height = DesignHeight
                chkMoreLess.Image = My.Resources.SoundControlResource.up
            Else
                Me.Height = TrackBarPan.Top - 1
                chkMoreLess.Image = My.Resources.SoundControlResource.down
            End If
            RaiseEvent MoreChanged()
        End Set
    End Property

    ''' <summary>
    ''' The field is typed PlayQueue while the property is Object so COM hosts can pass it. A value
    ''' that is neither a PlayQueue nor Nothing fails the implicit conversion when assigned.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Private WithEvents _LANNONORSoundObj As PlayQueue = Nothing
    Public Property LANNONORSoundObj() As Object
        Get
            Return _LANNONORSoundObj
        End Get
        Set(ByVal value As Object)
            ' Unchecking mute first means its CheckedChanged handler sends Mute = False to the
            ' previous object, if any, before the handlers are moved to the new one.
            chkMute.Checked = False
            If Not _LANNONORSoundObj Is Nothing Then
                RemoveHandler _LANNONORSoundObj.OnQueueStart, AddressOf oev.OnQueueStart
                RemoveHandler _LANNONORSoundObj.OnQueueDone, AddressOf oev.OnQueueDone
                RemoveHandler _LANNONORSoundObj.OnStartPlaying, AddressOf oev.OnStartPlaying
                RemoveHandler _LANNONORSoundObj.OnStopPlaying, AddressOf oev.OnStopPlaying
            End If
            _LANNONORSoundObj = value
            ' setupCombo clears the list and sets SelectedIndex, which raises SelectedIndexChanged
            ' and opens the chosen device. It uses the device GUID that config holds at this
            ' moment, so the saved device is matched only if loadSetup has already read it.
            setupCombo(config.DeviceGUID)
            If Not _LANNONORSoundObj Is Nothing Then
                AddHandler _LANNONORSoundObj.OnQueueStart, AddressOf oev.OnQueueStart
                AddHandler _LANNONORSoundObj.OnQueueDone, AddressOf oev.OnQueueDone
                AddHandler _LANNONORSoundObj.OnStartPlaying, AddressOf oev.OnStartPlaying
                AddHandler _LANNONORSoundObj.OnStopPlaying, AddressOf oev.OnStopPlaying
                ' The new object takes the control's current mute, volume and pan state instead of
                ' keeping its own.
                _LANNONORSoundObj.Mute = False
                _LANNONORSoundObj.volume = TrackBarVolume.Value
                _LANNONORSoundObj.pan = TrackBarPan.Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The same as setting LANNONORSoundObj, for hosts that cannot assign an object to a property.
    ''' </summary>
    Public Sub SetLANNONORSoundObj(ByVal value As Object)
        LANNONORSoundObj = value
    End Sub

#End Region


#Region "SoundControls public methods"

    ''' <summary>
    ''' The host calls this after setting configFileName and ConfigSection, because loadSetup reads
    ''' them. Me.Handle is needed for device notifications, and deviceNotificationHandle keeps the registration so Dispose
    ''' can release it.
    ''' </summary>
    Public Sub init()
        If _More Then
            chkMoreLess.Visible = False
        End If
        deviceNotificationHandle = RegisterHidNotification()
        btnCenter.Text = " "
        oev.oControl = Me
        ' Setting TrackBar values in code does not raise Scroll, so the loaded volume and pan
        ' reach a PlayQueue only when LANNONORSoundObj is assigned after this call, or when a
        ' slider is moved.
        loadSetup()
    End Sub
#End Region

#Region "SoundControls private methods"
    Private Sub SoundControls_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Moving the slider also clears mute, and this pushes Mute = False through
    ''' chkMute_CheckedChanged. At volume 0 the mute button is disabled; it is re-enabled as soon as
    ''' the volume is above 0.
    ''' </summary>
    Private Sub TrackBarVolume_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarVolume.Scroll
        If Not _LANNONORSoundObj Is Nothing Then
            _LANNONORSoundObj.Volume = TrackBarVolume.Value
        End If
        chkMute.Checked = False
        chkMute.Enabled = (TrackBarVolume.Value <> 0)
    End Sub

    Private Sub TrackBarPan_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarPan.Scroll
        If Not _LANNONORSoundObj Is Nothing Then
            _LANNONORSoundObj.Pan = CType(sender, TrackBar).Value
        End If
    End Sub

    ''' <summary>
    ''' After a dump the button shows the pause image, the state that SoundEvent also shows on
    ''' ONSTARTPLAYING.
    ''' </summary>
    Private Sub btnDump_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDump.Click
        If Not _LANNONORSoundObj Is Nothing Then
            _LANNONORSoundObj.Dump()
        End If
        btnPausePlay.Image = My.Resources.SoundControlResource.pause
    End Sub

    ''' <summary>
    ''' Toggles Paused. The button shows pause while playing and _next while paused, so the image
    ''' offers the opposite action.
    ''' </summary>
    Private Sub btnPausePlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPausePlay.Click
        If Not _LANNONORSoundObj Is Nothing Then
            If _LANNONORSoundObj.Paused Then
                _LANNONORSoundObj.Paused = False
                btnPausePlay.Image = My.Resources.SoundControlResource.pause
            Else
                _LANNONORSoundObj.Paused = True
                btnPausePlay.Image = My.Resources.SoundControlResource._next
            End If

        End If
    End Sub

    Friend Sub BtnSkip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSkip.Click
        If Not _LANNONORSoundObj Is Nothing Then
            _LANNONORSoundObj.Skip()
        End If
    End Sub

    ''' <summary>
    ''' The value is set in code, so Scroll does not fire and the pan must be pushed to the
    ''' PlayQueue directly.
    ''' </summary>
    Private Sub btnCenter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCenter.Click
        TrackBarPan.Value = 0
        If Not _LANNONORSoundObj Is Nothing Then
            _LANNONORSoundObj.Pan = 0
        End If
    End Sub

    Private Sub comboboxDevice_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboboxDevice.SelectedIndexChanged
        If Not _LANNONORSoundObj Is Nothing Then
            With _LANNONORSoundObj
                ' The combo items were added in PlayDevices order by setupCombo, so the selected
                ' index selects the same entry in PlayDevices, whose DriverGUID is opened on the
                ' queue's own Handle.
                .Open(_LANNONORSoundObj.Handle, CType(.PlayDevices(CType(sender, ComboBox).SelectedIndex), PlayQueue.PlayDeviceInfo).DriverGUID)
            End With
            chkMute.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Adds the single placeholder entry without clearing the list, so callers clear it first, as
    ''' setupCombo does.
    ''' </summary>
    Public Sub SetupNoSoundAvailable()
        Dim di As New PlayQueue.PlayDeviceInfo

        di.Description = "(sound not avaialble)"
        comboboxDevice.Items.Add(di.Description)
        comboboxDevice.SelectedIndex = 0
    End Sub


    Private Sub setupCombo(ByVal myGuid As Guid)
        ' Clear resets SelectedIndex to -1, so the later assignment always raises
        ' SelectedIndexChanged and reopens the chosen device. Example: devices A, B and C with B
        ' matching myGuid give SoundIndex 1.
        comboboxDevice.Items.Clear()
        Dim index As Int32 = 0
        Dim SoundIndex As Int32 = 0
        If Not _LANNONORSoundObj Is Nothing Then
            For Each deviceInfo As PlayQueue.PlayDeviceInfo In _LANNONORSoundObj.PlayDevices
                comboboxDevice.Items.Add(deviceInfo.Description)
                ' If no device matches the saved GUID, index 0 is kept and the first device is
                ' chosen. If several match, the last one wins. The no-sound placeholder has no GUID.
                If deviceInfo.DriverGUID IsNot Nothing AndAlso (myGuid = New Guid(deviceInfo.DriverGUID)) Then SoundIndex = index
                index += 1
            Next
            comboboxDevice.SelectedIndex = SoundIndex
        Else
            SetupNoSoundAvailable()
        End If


    End Sub

    Private Sub chkMute_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMute.CheckedChanged
        If chkMute.Checked Then
            chkMute.Image = My.Resources.SoundControlResource.Speaker_mute18
        Else
            chkMute.Image = My.Resources.SoundControlResource.Speaker18
        End If
        If Not _LANNONORSoundObj Is Nothing Then
            _LANNONORSoundObj.Mute = chkMute.Checked
        End If
    End Sub

    ''' <summary>
    ''' Settings are saved before MyBase.Dispose because saveSetup reads the sliders and the combo
    ''' selection, which must still exist at that point.
    ''' </summary>
    Private Overloads Sub Dispose()
        UnregisterDeviceNotification(deviceNotificationHandle)
        If Not _LANNONORSoundObj Is Nothing Then
            RemoveHandler _LANNONORSoundObj.OnQueueStart, AddressOf oev.OnQueueStart
            RemoveHandler _LANNONORSoundObj.OnQueueDone, AddressOf oev.OnQueueDone
            RemoveHandler _LANNONORSoundObj.OnStartPlaying, AddressOf oev.OnStartPlaying
            RemoveHandler _LANNONORSoundObj.OnStopPlaying, AddressOf oev.OnStopPlaying
        End If
        ' Config Part
        saveSetup()
        MyBase.Dispose()
    End Sub

    ' Config part

    Private Sub loadSetup()
        ' The file name and section must be set on config before ReadKeysFromConfig reads the
        ' keys.
        config.SetConfigurationFileName(_ConfigFileName)
        config.SetConfigurationSection(_ConfigSection)
        config.ReadKeysFromConfig()
        ' A stored volume or pan outside a slider's Minimum to Maximum range makes the assignment
        ' throw.
        TrackBarVolume.Value = config.Volume
        TrackBarPan.Value = config.Pan
        IsConfigRead = True
    End Sub

    ''' <summary>
    ''' Writes the sliders and the chosen device back, once loadSetup has named the file and section.
    ''' </summary>
    Private Sub saveSetup()
        If Not IsConfigRead Then Return
        config.Volume = TrackBarVolume.Value
        config.Pan = TrackBarPan.Value
        ' A device with no DriverGUID leaves the stored DeviceGUID unchanged, so the last real
        ' device chosen stays saved.
        If Not _LANNONORSoundObj Is Nothing AndAlso comboboxDevice.SelectedIndex >= 0 Then
            Dim di As PlayQueue.PlayDeviceInfo = CType(_LANNONORSoundObj.PlayDevices(comboboxDevice.SelectedIndex), PlayQueue.PlayDeviceInfo)
            If di.DriverGUID IsNot Nothing Then config.DeviceGUID = New Guid(di.DriverGUID)
        End If
        config.WriteKeysToConfig()
    End Sub
    ''' <summary>
    ''' Updates the transport buttons for known status strings; every value, matched or not, is then
    ''' re-raised as StatusChanged. ONSTOPPLAYING switches to the _next image only while paused, so
    ''' a stop without a pause keeps the pause image.
    ''' </summary>
    Friend Sub SoundEvent(ByVal e As Object)
        Select Case e
            Case "ONQUEUEDONE"
                btnDump.Enabled = False
                btnPausePlay.Enabled = False
                btnSkip.Enabled = False
            Case "ONQUEUESTART"
                btnDump.Enabled = True
                btnPausePlay.Enabled = True
                btnSkip.Enabled = True
            Case "ONSTARTPLAYING"
                btnPausePlay.Image = My.Resources.SoundControlResource.pause
            Case "ONSTOPPLAYING"
                If _LANNONORSoundObj.Paused Then
                    btnPausePlay.Image = My.Resources.SoundControlResource._next
                End If

        End Select
        RaiseEvent StatusChanged(e)
    End Sub
#End Region

#Region "SoundControls public events"
    ''' <summary>
    ''' Has the same signature as SoundEvent.
    ''' </summary>
    Friend Delegate Sub SoundEventHandler(ByVal e As Object)
    Public Event MoreChanged()
    Public Event StatusChanged(ByVal Status As Object)
#End Region


    Private Sub chkMoreLess_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMoreLess.CheckedChanged
        ' Routes the checkbox through the More property so the labels, height and MoreChanged
        ' event stay consistent.
        More = chkMoreLess.Checked
    End Sub

    ''' <summary>
    ''' Builds a DEV_BROADCAST_DEVICEINTERFACE filter in unmanaged memory and registers this window
    ''' for it. Me.Handle creates the window handle if it does not exist yet, and the buffer is
    ''' freed whether or not registration succeeds.
    ''' </summary>
    Private Function RegisterHidNotification() As IntPtr
        ' Create the empty broadcast structure

        Dim DevBroadcastDeviceInterface As New DEV_BROADCAST_DEVICEINTERFACE
        Dim pDevBroadcastDeviceInterface As IntPtr

        ' and fill it in as a DEV_BROADCAST_DEVICEINTERFACE
        Dim size As Integer = Marshal.SizeOf(DevBroadcastDeviceInterface)


        DevBroadcastDeviceInterface.dbcc_size = size
        DevBroadcastDeviceInterface.dbcc_devicetype = DBT_DEVTYP_DEVICEINTERFACE
        DevBroadcastDeviceInterface.dbcc_reserved = 0

        ' The class GUID limits the notifications to device interfaces of that class.
        DevBroadcastDeviceInterface.dbcc_classguid = GUID_DEVINTERFACE_USB_DEVICE
        DevBroadcastDeviceInterface.dbcc_name = 0

        ' Allocate memory for the buffer
        pDevBroadcastDeviceInterface = Marshal.AllocHGlobal(size)

        ' Copy the DevBroadcastDeviceInterface to the buffer
        Marshal.StructureToPtr(DevBroadcastDeviceInterface, pDevBroadcastDeviceInterface, True)

        ' Register for the device events.
        RegisterHidNotification = RegisterDeviceNotification(Me.Handle, pDevBroadcastDeviceInterface, DEVICE_NOTIFY_WINDOW_HANDLE)

        ' A zero handle means the registration failed. The control carries on without device
        ' notifications, and deviceNotificationHandle stays zero.
        If RegisterHidNotification = IntPtr.Zero Then
            MessageBox.Show("SounControls RegisterDeviceNotification Error: " & GetLastError.ToString)
        End If
        Marshal.FreeHGlobal(pDevBroadcastDeviceInterface)
    End Function

    Private Sub comboboxDevice_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles comboboxDevice.MouseDown
        ' The rebuild is deferred until the user next presses the mouse on the combo, so several
        ' arrivals and removals cost one rebuild.
        If NeedToRebuildCombo Then
            Dim myGuid As Guid
            If Not _LANNONORSoundObj Is Nothing Then
                ' This must read the GUID before LoadPlayDevices replaces the list, because
                ' SelectedIndex points into the old list. The same device is reselected if it is
                ' still present. The no-sound placeholder has no GUID and counts as the default device.
                myGuid = New Guid(If(_LANNONORSoundObj.PlayDevices(comboboxDevice.SelectedIndex).DriverGUID, Guid.Empty).ToString)
                _LANNONORSoundObj.LoadPlayDevices()
                setupCombo(myGuid)
            Else
                ' With no PlayQueue, setupCombo shows only the placeholder, and the GUID argument
                ' is not used.
                setupCombo(Nothing)
            End If
            ' Cleared only after a rebuild, so a mouse-down with the flag unset leaves the list
            ' untouched.
            NeedToRebuildCombo = False
        End If

    End Sub


End Class
