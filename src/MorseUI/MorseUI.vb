Imports System.ComponentModel
Imports LANNONOR.LOGic.Morse
Imports System.Windows.Forms


<ComClass("3bccce45-6c34-48e5-a48c-165f2c17f0c3", "efb7e3f0-fed4-413c-956a-c260d028dd17", "873bf7c4-812c-4817-a6f9-1110138fd48b")> _
Partial Public Class MorseUI


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ' It is important that this call to OnCreateControl() is made
        ' after the call to InitializeComponent();
        OnCreateControl()

    End Sub

#Region "Interop COM Registration"

    ''' <summary>
    ''' These must equal the GUIDs in the ComClass attribute. Changing any of them breaks COM
    ''' clients that registered the old IDs.
    ''' </summary>
    Public Const ClassId As String = "3bccce45-6c34-48e5-a48c-165f2c17f0c3"
    Public Const InterfaceId As String = "efb7e3f0-fed4-413c-956a-c260d028dd17"
    Public Const EventsId As String = "873bf7c4-812c-4817-a6f9-1110138fd48b"

    <EditorBrowsable(EditorBrowsableState.Never)> _
    <Runtime.InteropServices.ComRegisterFunction()> _
    Private Shared Sub Register(ByVal t As Type)
        ComRegistration.RegisterControl(t)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    <Runtime.InteropServices.ComUnregisterFunction()> _
    Private Shared Sub Unregister(ByVal t As Type)
        ComRegistration.UnregisterControl(t)
    End Sub

#End Region

#Region "Interop Events"

    Public Event Click()
    Public Event DblClick()

#End Region

#Region "Interop Event Handlers"
    ' These handlers are needed in order to make sure the control raises the proper events 
    ' when a LANNONOR user Presses on the control, depending on the locale, a "press" may cause 
    ' Click or a DoubleClick events.

    Private Sub InteropUserControl_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Click
        RaiseEvent Click()
    End Sub

    Private Sub InteropUserControl_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles Me.DoubleClick
        RaiseEvent DblClick()
    End Sub

#End Region

#Region "Interop Property Overrides"

    Public Overloads Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    Public Overloads Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property

    Public Overloads Property ForegroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.ForeColor)
        End Get
        Set(ByVal value As Integer)
            MyBase.ForeColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property

    Public Overloads Property BackgroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.BackColor)
        End Get
        Set(ByVal value As Integer)
            MyBase.BackColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property

    ''' <summary>
    ''' The getter always returns Nothing, and the setter always clears the base image, whatever
    ''' value is passed.
    ''' </summary>
    Public Overloads Overrides Property BackgroundImage() As System.Drawing.Image
        Get
            ' Background images are not supported for Interop compatible user controls
            Return Nothing
        End Get
        Set(ByVal value As System.Drawing.Image)

            ' Set the background image of the control to nothing and display
            ' a messagebox to inform the LANNONOR developer of the correct work around.
            ' 
            ' In the future, to set the background image of the picture box that wraps the button combination,
            ' either modify the image in the picture box in the control directly or wire up handlers to expose
            ' the background image of the picture box and set the image property on the button combination.
            If Not value Is Nothing Then
                MsgBox( _
                    "Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.", _
                    MsgBoxStyle.Information)
            End If

            MyBase.BackgroundImage = Nothing
        End Set

    End Property

    Public Overloads Overrides Sub Refresh()
        MyBase.Refresh()
    End Sub

#End Region

Private Sub UserControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        ActiveXControlHelpers.HandleFocus(Me)
    End Sub

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Private WithEvents _MorseObj As Annunciator = Nothing


    Private config As MorseControlsConfig = New MorseControlsConfig()

    Private _ConfigFileName As String = ""
    Private _ConfigSection As Object = ""

    Public Property configFileName() As String
        Set(ByVal value As String)
            _ConfigFileName = value
        End Set
        Get
            Return _ConfigFileName
        End Get
    End Property
    Public Property ConfigSection() As String
        Set(ByVal value As String)
            _ConfigSection = value
        End Set
        Get
            Return _ConfigSection
        End Get
    End Property


#Region " Special handlers for Interop "

    ' The Message Loop Is A bit different In Interop controls. These handlers are
    ' needed to ensure Events are raised correctly in common scenarios.
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        ' WM_Enter
        If m.Msg = 7 Then
            ' Make sure the control raises it's OnEnter event
            Me.OnEnter(New EventArgs)
        ElseIf m.Msg = 528 Then
            ' WM_ParentNotify
            ' For an interop usercontrol, this message is sent when a contol in the UserControl has been pressed.
            ' We want the UserControl to grab the focus if a child didn't already cause it

            ' Make sure the control raises it's OnEnter event if wParam is WM_LButtonDown or WM_RButtonDown
            If m.WParam.ToInt32() = &H201 OrElse m.WParam.ToInt32 = 516 Then
                ' Enter is raised only when focus is not already inside the control, so clicking
                ' between child controls does not repeat it.
                If Me.ContainsFocus = False Then Me.OnEnter(New EventArgs)
            End If

        ElseIf m.Msg = 2 Then
            'WM_DESTROY

            ' Make sure the control is disposed of properly 
            'OS sends this message to a control in the event it is unloaded unexpectedly
            If Me.IsDisposed = False AndAlso Me.Disposing = False Then
                Me.Dispose()
            End If

        End If

        MyBase.WndProc(m)
    End Sub


    Private Sub InteropUserControl_ControlAdded(ByVal sender As Object, ByVal e As ControlEventArgs) Handles MyBase.ControlAdded

        ActiveXControlHelpers.WireUpHandlers(e.Control, AddressOf ValidationHandler)

    End Sub

#End Region


    ''' <summary>
    ''' There is no way to override the focus/validation events for child
    ''' contols, so here we need to wire up our own event handler. We'll replay
    ''' the UserControl focus events when the child controls are losing focus.
    ''' </summary>
    Friend Sub ValidationHandler(ByVal sender As Object, ByVal e As EventArgs)
        ' This runs only once focus has left the whole user control. If validation is cancelled,
        ' focus goes back to the active child and Validated is not raised.
        If Me.ContainsFocus = False Then
            Me.OnLeave(e)
            If Me.CausesValidation Then
                Dim ce As New CancelEventArgs
                Me.OnValidating(ce)
                If ce.Cancel AndAlso Me.ActiveControl IsNot Nothing Then
                    Me.ActiveControl.Focus()
                    Exit Sub
                End If
                Me.OnValidated(e)
            End If
        End If
    End Sub

#Region " Save On Dispose "

    ''' <summary>
    ''' Within this class, Me.Dispose() binds to this overload, so the WM_DESTROY branch saves the
    ''' current spinner values before the base dispose.
    ''' </summary>
    Private Overloads Sub Dispose()

        saveSetup()

        MyBase.Dispose()
    End Sub

#End Region

#Region " Public Accessible Items "

    ''' <summary>
    ''' The value is converted to Annunciator at run time, so any other object type throws here.
    ''' Nothing detaches the generator, and spinner changes are then kept only in the control.
    ''' </summary>
    Public Sub SetMorseObj(ByVal value As Object)

        _MorseObj = value
        If Not _MorseObj Is Nothing Then
            _MorseObj.Elements.WPM = Me.spnWPM.Value
            _MorseObj.Elements.Weight = Me.spnWeight.Value
            _MorseObj.Elements.Farnsworth = Me.spnFarnsworthPercent.Value
            _MorseObj.Frequency = Me.spnPitch.Value
            ' The handler ignores its arguments and reads the spinner, so this call only sets the
            ' Farnsworth WPM range and pulls both Farnsworth values from the newly attached
            ' generator.
            spnWPM_ValueChanged(Nothing, 0)
        End If
    End Sub

#End Region

#Region " Control Implementation "

    Public Function Init() As Boolean

        loadSetup()

        Return Nothing
    End Function

#End Region

#Region " Save Setup for Next Use "

    ''' <summary>
    ''' This writes to the file and section that loadSetup passed to config, so a save relies on
    ''' Init having run first.
    ''' </summary>
    Private Sub saveSetup()

        config.WPM = Me.spnWPM.Value
        config.Weight = Me.spnWeight.Value
        config.Farnsworth = Me.spnFarnsworthPercent.Value
        config.Frequency = Me.spnPitch.Value

        config.WriteKeysToConfig()

    End Sub

    Private Sub loadSetup()

        config.SetConfigurationFileName(_ConfigFileName)
        config.SetConfigurationSection(_ConfigSection)
        config.ReadKeysFromConfig()

        ' Setting the spinners raises their ValueChanged handlers, which reach the generator only
        ' if one is already attached. If Init runs before SetMorseObj, SetMorseObj pushes these
        ' values instead.
        Me.spnWPM.Value = config.WPM
        Me.spnWeight.Value = config.Weight
        Me.spnFarnsworthPercent.Value = config.Farnsworth
        Me.spnPitch.Value = config.Frequency

    End Sub

#End Region

#Region " Pitch Value Change "

    ''' <summary>
    ''' Pitch has no derived values, so only the generator frequency is updated.
    ''' </summary>
    Private Sub spnPitch_ValueChanged(ByVal sender As LANNONORWindowsControls.TrackBarSpinner, ByVal value As Decimal) Handles spnPitch.ValueChanged
        If Not _MorseObj Is Nothing Then _MorseObj.Frequency = value

    End Sub

#End Region

#Region " WPM Value Change "

    ''' <summary>
    ''' The Farnsworth WPM range follows the character speed: from WPM up to three times WPM, so 15
    ''' WPM gives 15 to 45. WPM is written to the generator first, so the Farnsworth values read
    ''' back below reflect the new speed.
    ''' </summary>
    Private Sub spnWPM_ValueChanged(ByVal sender As LANNONORWindowsControls.TrackBarSpinner, ByVal value As Decimal) Handles spnWPM.ValueChanged
        If Not _MorseObj Is Nothing Then
            _MorseObj.Elements.WPM = Me.spnWPM.Value
            ' A new range moves a Farnsworth WPM outside it to its end, and that spinner's handler
            ' then writes it to the generator: the generator's Farnsworth is kept over it.
            Dim farnsworth As Double = _MorseObj.Elements.Farnsworth
            spnFansworthWPM.Minimum = Me.spnWPM.Value
            spnFansworthWPM.Maximum = CInt(Me.spnWPM.Value * 3)
            _MorseObj.Elements.Farnsworth = farnsworth
            spnFansworthWPM.Value = _MorseObj.Elements.FarnsworthWPM
            spnFarnsworthPercent.Value = _MorseObj.Elements.Farnsworth
        End If
    End Sub

#End Region

#Region " Weight Value Change "

    Private Sub spnWeight_ValueChanged(ByVal sender As LANNONORWindowsControls.TrackBarSpinner, ByVal value As Decimal) Handles spnWeight.ValueChanged
        If Not _MorseObj Is Nothing Then
            _MorseObj.Elements.Weight = Me.spnWeight.Value
        End If
    End Sub

#End Region

#Region " Farnsworth Percent Value Change "

    Private Sub spnFarnsworthPercent_ValueChanged(ByVal sender As LANNONORWindowsControls.TrackBarSpinner, ByVal value As Decimal) Handles spnFarnsworthPercent.ValueChanged
        If Not _MorseObj Is Nothing Then
            _MorseObj.Elements.Farnsworth = Me.spnFarnsworthPercent.Value
            ' Farnsworth percent and Farnsworth WPM are two views of one setting: each handler
            ' writes its own value to the generator and takes the other back from it.
            spnFansworthWPM.Value = _MorseObj.Elements.FarnsworthWPM
        End If
    End Sub

#End Region

#Region " Farnsworth WPM Value Change "

    Private Sub spnFansworthWPM_ValueChanged(ByVal sender As LANNONORWindowsControls.TrackBarSpinner, ByVal value As Decimal) Handles spnFansworthWPM.ValueChanged
        If Not _MorseObj Is Nothing Then
            _MorseObj.Elements.FarnsworthWPM = Me.spnFansworthWPM.Value
            spnFarnsworthPercent.Value = _MorseObj.Elements.Farnsworth
        End If
    End Sub

#End Region

    Private Sub btnCenter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCenter.Click
        ' The designer gives Weight a range of -50 to 90, so zero is an in-range neutral weight
        ' rather than the minimum.
        spnWeight.Value = 0
    End Sub

End Class
