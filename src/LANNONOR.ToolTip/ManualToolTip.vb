' Wraps a Win32 tooltip window, driven through user32 calls, so tips can be attached to controls
' and shown at chosen points. SetToolTip and GetToolTip keep a table of control texts and register
' each control as a tool; together they back the designer's ToolTip extender property.
' CreateToolTip rebuilds the window for one control and re-applies the stored properties. Show
' places a tracking tip beside a control and arms handlers and a timer that later close it through
' Destroy. Every tool message reuses the single ti structure, so each call leaves it describing
' the last tool it touched.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Threading
Imports System.Timers

''' <summary>
''' Designer hosts pair the ToolTip name with GetToolTip and SetToolTip to offer a ToolTip property
''' on each object CanExtend accepts.
''' </summary>
<ProvideProperty("ToolTip", GetType(Control))> _
Public Class ManualToolTip
    Inherits System.ComponentModel.Component
    Implements IExtenderProvider

    '/********************************************************************************
    '
    'Adding ToolTips to VB Project during run time
    '
    '/*********************** DEFAULT PROPERTIES *************************************
    '
    '     Set any of these values in code before calling the createtooltip function
    '     or somewhere before actually loading the tooltip into any tooltip
    '     required properties
    '
    '	* Title (Optional) :    Title that appears at top of tip
    '	* Icon  (Optional)    : one of the following (err, info, warning)
    '	* TipText (Required)
    '
    '/********************************************************************************

    Private Declare Sub InitCommonControls Lib "comctl32.dll" ()
    ''' <summary>
    ''' A Declare without a character set marshals strings as ANSI, which matches the A entry points
    ''' aliased here.
    ''' </summary>
    Private Declare Function CreateWindowEx Lib "user32.dll" Alias "CreateWindowExA" (ByVal dwExStyle As Integer, ByVal lpClassName As String, ByVal lpWindowName As String, ByVal dwStyle As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hWndParent As Integer, ByVal hMenu As Integer, ByVal hInstance As Integer, ByRef lpParam As Integer) As Integer
    ''' <summary>
    ''' The three SendMessage aliases differ only in how lParam is passed: a TOOLINFO by reference,
    ''' an ANSI string, or a plain integer.
    ''' </summary>
    Private Declare Function SendMessageBT Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As TOOLINFO) As Integer
    Private Declare Function SendMessageStr Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer
    Private Declare Function SendMessageLong Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Function DestroyWindow Lib "user32.dll" (ByVal hwnd As Integer) As Integer
    Private Declare Function ClientToScreen Lib "user32.dll" (ByVal hwnd As Integer, ByRef lpPoint As POINTAPI) As Integer
    Private Declare Function SetWindowPos Lib "user32.dll" (ByVal hwnd As Integer, ByVal hWndInsertafter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal CX As Integer, ByVal CY As Integer, ByVal uFlags As Integer) As Boolean

    ' Windows  constants

    Private Const WM_USER As Short = &H400S
    Private Const WM_SETFONT As Integer = &H30
    Private Const CW_USEDEFAULT As Integer = CInt(&H80000000)
    Private Const TTS_NOPREFIX As Short = &H2
    Private Const TTF_TRANSPARENT As Short = &H100
    Private Const TTF_CENTERTIP As Short = &H2S
    Private Const TTM_ADDTOOLA As Integer = (WM_USER + 4)
    Private Const TTM_ACTIVATE As Integer = (WM_USER + 1)
    Private Const TTM_UPDATETIPTEXT As Integer = (WM_USER + 12)
    Private Const TTM_UPDATETIPTEXTA As Integer = (WM_USER + 12)
    Private Const TTM_SETMAXTIPWIDTH As Integer = (WM_USER + 24)
    Private Const TTM_SETTIPBKCOLOR As Integer = (WM_USER + 19)
    Private Const TTM_SETTIPTEXTCOLOR As Integer = (WM_USER + 20)
    Private Const TTM_SETTITLE As Integer = (WM_USER + 32)
    Private Const TTS_BALLOON As Short = &H40
    Private Const TTS_ALWAYSTIP As Short = &H1S
    Private Const TTF_SUBCLASS As Short = &H10S
    Private Const TTF_TRACK As Short = &H20S
    Private Const TTF_IDISHWND As Short = &H1S
    Private Const TTM_SETDELAYTIME As Integer = (WM_USER + 3)
    Private Const TTDT_AUTOPOP As Short = 2
    Private Const TTDT_INITIAL As Short = 3
    Private Const TTM_TRACKACTIVATE As Integer = (WM_USER + 17)
    Private Const TTM_TRACKPOSITION As Integer = (WM_USER + 18)
    Private Const WS_POPUP As Integer = &H80000000
    Private Const TTM_ADDTOOL As Integer = (WM_USER + 4)
    Private Const TTM_DELTOOL As Integer = (WM_USER + 5)
    Private Const TTM_GETTOOLINFO As Integer = (WM_USER + 8)
    Private Const TTM_SETTOOLINFO As Integer = (WM_USER + 9)

    Private Const TOOLTIPS_CLASSA As String = "tooltips_class32"

    Private Const SWP_NOSIZE As Integer = &H1
    Private Const SWP_NOMOVE As Integer = &H2
    Private Const SWP_NOACTIVATE As Integer = &H10

    ''' <summary>
    ''' Passed as the insert-after handle to SetWindowPos, -1 places the tip window in the topmost
    ''' band.
    ''' </summary>
    Private TOPMOST As Integer = -1

    ''' <summary>
    ''' Colour fields hold COLORREF integers; CreateToolTip treats zero as unset and does not send
    ''' it.
    ''' </summary>
    Private m_BackColor As Integer
    Private _Title As String
    Private m_ForeColor As Integer
    Private m_Icon As ttIconType
    Private m_Centered As Boolean
    Private m_Style As ttStyleEnum = ttStyleEnum.TTBalloon
    Private m_TipText As String
    Private m_VisibleTime As Integer
    Private m_DelayTime As Integer
    Private m_PopupOnDemand As Boolean
    ''' <summary>
    ''' Handle of the live tip window. Destroy resets it to zero, and most setters then only store
    ''' their value.
    ''' </summary>
    Private m_lTTHwnd As Integer
    Private m_TipFont As Font
    Private m_lParentHwnd As Integer
    ''' <summary>
    ''' Shared by SetToolTip, CreateToolTip, TipText, Show and Control_Resize, so its hwnd, id and
    ''' flags are whatever the last of these wrote.
    ''' </summary>
    Private ti As TOOLINFO

    Enum ttStyleEnum
        TTStandard
        TTBalloon
    End Enum

    Enum ttIconType
        TTNoIcon
        TTIconInfo
        TTIconWarning
        TTIconError
    End Enum

    ''' <summary>
    ''' Set by Show and cleared by Destroy, so Destroy knows which handlers to detach.
    ''' </summary>
    Private Control As Control = Nothing
    Private controlParent As Object = Nothing

    ''' <summary>
    ''' Runs only while the minimum display time is still counting; its Enabled flag is read as "too
    ''' early to close".
    ''' </summary>
    Private minDisplayTimer As New System.Timers.Timer()
    ''' <summary>
    ''' Maps each registered control to its text; a control counts as a registered tool exactly
    ''' while it is a key here.
    ''' </summary>
    Private tooltexts = New System.Collections.Hashtable()
    Private _MinDisplayTime = 1000
    Private _MaxWidth As Integer = 200

    Public Sub New()
        InitCommonControls()
        m_DelayTime = 500
        m_VisibleTime = 5000
        m_PopupOnDemand = False

        minDisplayTimer.Interval = _MinDisplayTime
        minDisplayTimer.Enabled = False

        AddHandler minDisplayTimer.Elapsed, AddressOf minDisplayTimer_Elapsed

        ti = New TOOLINFO()
        ti.lFlags = TTF_TRANSPARENT Or TTF_SUBCLASS
        ti.lSize = Marshal.SizeOf(ti)
        ' The window is created at construction with no owner, so setters and SetToolTip have a
        ' handle even before CreateToolTip runs.
        m_lTTHwnd = CreateWindowEx(0, TOOLTIPS_CLASSA, String.Empty, (WS_POPUP Or TTS_NOPREFIX Or TTS_ALWAYSTIP Or TTS_BALLOON), CW_USEDEFAULT, CW_USEDEFAULT, CW_USEDEFAULT, CW_USEDEFAULT, m_lParentHwnd, 0, 0, Nothing)
        SetWindowPos(m_lTTHwnd, TOPMOST, 0, 0, 0, 0, SWP_NOACTIVATE Or SWP_NOMOVE Or SWP_NOSIZE)
        SendMessageLong(m_lTTHwnd, TTM_SETMAXTIPWIDTH, 0, _MaxWidth)


    End Sub

    Public Property VisibleTime() As Integer
        Get
            Return m_VisibleTime
        End Get

        Set(ByVal Value As Integer)
            m_VisibleTime = Value
            ' TTDT_AUTOPOP is the time in milliseconds a shown tip stays up; the default 5000
            ' keeps it for five seconds.
            If m_lTTHwnd <> 0 Then SendMessageLong(m_lTTHwnd, TTM_SETDELAYTIME, TTDT_AUTOPOP, m_VisibleTime)
        End Set
    End Property

    Public Property [DelayTime]() As Integer
        Get
            Return m_DelayTime
        End Get

        Set(ByVal Value As Integer)
            m_DelayTime = Value
            ' TTDT_INITIAL is the hover delay in milliseconds before the tip appears.
            If m_lTTHwnd <> 0 Then SendMessageLong(m_lTTHwnd, TTM_SETDELAYTIME, TTDT_INITIAL, m_DelayTime)
        End Set
    End Property

    Public Property MinDisplayTime() As Integer
        Get
            Return _MinDisplayTime
        End Get

        Set(ByVal Value As Integer)
            _MinDisplayTime = Value
            ' A System.Timers.Timer rejects an interval of zero or less. Such a value is stored
            ' but keeps the old interval, and Show then never starts the timer.
            If Value > 0 Then minDisplayTimer.Interval = Value
        End Set
    End Property

    <DefaultValueAttribute(200)> _
Public Property MaxWidth() As Integer
        Get
            Return _MaxWidth
        End Get

        Set(ByVal Value As Integer)
            _MaxWidth = Value
            ' This setter sends even when the handle is zero, unlike the other setters.
            SendMessageLong(m_lTTHwnd, TTM_SETMAXTIPWIDTH, 0, _MaxWidth)
        End Set
    End Property

    Public Property [TipFont]() As Font
        Get
            Return m_TipFont
        End Get

        Set(ByVal Value As Font)

            m_TipFont = Value
            If m_lTTHwnd <> 0 Then
                If m_TipFont IsNot Nothing Then
                    ' ToHfont makes a GDI font from the managed one; an lParam of 1 asks the tip
                    ' to redraw with it.
                    SendMessageLong(m_lTTHwnd, WM_SETFONT, m_TipFont.ToHfont().ToInt32(), 1)
                End If
            End If
        End Set
    End Property

    Public Property Icon() As ttIconType
        Get
            Return m_Icon
        End Get

        Set(ByVal Value As ttIconType)
            m_Icon = Value
            ' The title is sent only together with an icon. For example, Title "Hint" with
            ' TTNoIcon sends nothing, and the tip shows no title until an icon is chosen.
            If m_lTTHwnd <> 0 And Not (_Title Is Nothing) And m_Icon <> 0 Then SendMessageStr(m_lTTHwnd, TTM_SETTITLE, m_Icon, _Title)
        End Set
    End Property

    Public Property [ForeColor]() As Integer
        Get
            Return m_ForeColor
        End Get

        Set(ByVal Value As Integer)
            m_ForeColor = Value

            ' The colour travels in wParam as a COLORREF; lParam is unused.
            If m_lTTHwnd <> 0 Then SendMessageLong(m_lTTHwnd, TTM_SETTIPTEXTCOLOR, m_ForeColor, 0)
        End Set
    End Property

    Public Property Title() As String
        Get
            Return _Title
        End Get

        Set(ByVal Value As String)
            _Title = Value

            ' In VB string comparison Nothing equals "", so a Nothing title also sends nothing.
            If m_lTTHwnd <> 0 And _Title <> "" And m_Icon <> 0 Then SendMessageStr(m_lTTHwnd, TTM_SETTITLE, m_Icon, _Title)
        End Set
    End Property

    Public Property TipText() As String
        Get
            Return m_TipText
        End Get

        Set(ByVal Value As String)
            m_TipText = Value
            ti.text = Value

            ' The update goes to whichever tool ti currently describes, which is the control last
            ' touched by SetToolTip or CreateToolTip.
            If m_lTTHwnd <> 0 Then SendMessageBT(m_lTTHwnd, TTM_UPDATETIPTEXTA, 0, ti)
        End Set
    End Property

    ''' <summary>
    ''' PopupOnDemand, Style and Centered are read only by CreateToolTip, so changing them affects
    ''' only the next window it builds.
    ''' </summary>
    Public Property [PopupOnDemand]() As Boolean
        Get
            Return m_PopupOnDemand
        End Get

        Set(ByVal Value As Boolean)
            m_PopupOnDemand = Value
        End Set
    End Property

    Public Property [BackColor]() As Integer
        Get
            Return m_BackColor
        End Get

        Set(ByVal Value As Integer)
            m_BackColor = Value

            If m_lTTHwnd <> 0 Then SendMessageLong(m_lTTHwnd, TTM_SETTIPBKCOLOR, m_BackColor, 0)
        End Set
    End Property
    'Set tooltip style
    Public Property [Style]() As ttStyleEnum
        Get
            Return m_Style
        End Get

        Set(ByVal Value As ttStyleEnum)
            m_Style = Value
        End Set
    End Property
    Public Property [Centered]() As Boolean
        Get
            Return m_Centered
        End Get

        Set(ByVal Value As Boolean)
            m_Centered = Value
        End Set
    End Property

    Public Function GetToolTip(ByVal ctrl As Control) As String
        ' A control that was never registered, or was removed, yields Nothing.
        If tooltexts.Contains(ctrl) Then
            Return tooltexts(ctrl).ToString()
        End If
        Return Nothing
    End Function

    Public Sub SetToolTip(ByVal ctrl As Control, ByVal value As String)
        ' Nothing and an empty string both mean removal; removing an unregistered control does
        ' nothing.
        If value Is Nothing Then value = String.Empty
        If value = String.Empty Then 'remove
            If tooltexts.Contains(ctrl) Then
                tooltexts.Remove(ctrl)
                ti.hwnd = ctrl.Handle
                SendMessageBT(m_lTTHwnd, TTM_DELTOOL, 0, ti)
                RemoveHandler ctrl.Resize, AddressOf Control_Resize
            End If
        Else
            ti.hwnd = ctrl.Handle
            ' The tool rectangle is the control's whole client area, so the tip answers anywhere
            ' over it.
            ti.lpRect = ctrl.ClientRectangle
            ti.text = value
            If tooltexts.Contains(ctrl) Then 'update
                tooltexts(ctrl) = value
                SendMessageBT(m_lTTHwnd, TTM_UPDATETIPTEXT, 0, ti)
            Else 'add
                tooltexts.Add(ctrl, value)
                SendMessageBT(m_lTTHwnd, TTM_ADDTOOL, 0, ti)
                ' The Resize handler is attached only on first add, so repeated updates do not
                ' stack handlers.
                AddHandler ctrl.Resize, AddressOf Control_Resize
            End If

        End If
    End Sub

    ''' <summary>
    ''' Positions and activates a tracking tip at client point X, Y of oControl. The tool in ti must
    ''' carry TTF_TRACK, which CreateToolTip sets when PopupOnDemand is true, so CreateToolTip has
    ''' to run first.
    ''' </summary>
    Public Sub Show(ByVal X As Integer, ByVal Y As Integer, ByVal oControl As Control)

        Dim oPoint As POINTAPI
        oPoint.X = X
        oPoint.Y = Y

        ClientToScreen(oControl.Handle.ToInt32(), oPoint)

        ' TTM_TRACKPOSITION takes screen Y in the high word and X in the low word. For example,
        ' screen point (100, 50) gives 50 * 65536 + 100 = 3276900.
        Dim lParam As Integer = oPoint.Y * 65536

        lParam = lParam + oPoint.X

        SendMessageLong(m_lTTHwnd, TTM_TRACKPOSITION, 0, lParam)
        SendMessageBT(m_lTTHwnd, TTM_TRACKACTIVATE, True, ti)

        Control = oControl
        controlParent = oControl.Parent
        ' Any click on the control itself closes the tip through Destroy.
        AddHandler Control.MouseDown, AddressOf parent_mousedown

        ' Close handlers are attached only for Form or UserControl parents. Any other parent
        ' closes the tip again and throws.
        If TypeOf (controlParent) Is Form Then
            AddHandler DirectCast(controlParent, Form).MouseDown, New System.Windows.Forms.MouseEventHandler(AddressOf parent_mousedown)

            AddHandler DirectCast(controlParent, Form).FormClosing, AddressOf parent_EventArgs
            AddHandler DirectCast(controlParent, Form).Move, AddressOf parent_EventArgs
            AddHandler DirectCast(controlParent, Form).MouseMove, AddressOf parent_mousemove
        ElseIf TypeOf (controlParent) Is UserControl Then
            AddHandler DirectCast(controlParent, UserControl).MouseDown, New System.Windows.Forms.MouseEventHandler(AddressOf parent_mousedown)
            AddHandler DirectCast(controlParent, UserControl).Move, AddressOf parent_EventArgs
            AddHandler DirectCast(controlParent, UserControl).MouseMove, AddressOf parent_mousemove
        Else
            Destroy()
            Throw New Exception("Tooltip: control parent is not form or usercontrol")
        End If

        ' With a positive minimum time the timer starts here, and parent mouse moves are ignored
        ' until it elapses.
        If (_MinDisplayTime > 0) Then
            minDisplayTimer.Start()
        End If

    End Sub

    ''' <summary>
    ''' Makes oControl both the owner and the single tool of a fresh tip window. It then replays the
    ''' stored properties through their setters, which only send once the new handle exists.
    ''' </summary>
    Public Sub CreateToolTip(ByVal oControl As Control)

        ' Any earlier tip window is destroyed here, together with every tool added to it,
        ' including those from SetToolTip, which are dropped from the table too.
        For Each ctrl As Control In tooltexts.Clone().Keys
            SetToolTip(ctrl, Nothing)
        Next
        If (m_lTTHwnd <> 0) Then
            Call DestroyWindow(m_lTTHwnd)
        End If

        m_lParentHwnd = oControl.Handle.ToInt32()

        Dim Style As Integer


        If (m_Style = ttStyleEnum.TTBalloon) Then
            Style = Style Or TTS_BALLOON
        End If

        ' Unlike the window made in the constructor, this one gets only the balloon bit from
        ' Style.
        m_lTTHwnd = CreateWindowEx(0, TOOLTIPS_CLASSA, 0, Style, 0, 0, 0, 0, m_lParentHwnd, 0, 0, Nothing)

        ' Centered adds TTF_CENTERTIP. PopupOnDemand swaps TTF_SUBCLASS, where the tip follows the
        ' mouse over the control, for TTF_TRACK, where it appears only through Show.
        With ti
            If (m_Centered) Then
                If Not (m_PopupOnDemand) Then
                    .lFlags = TTF_TRANSPARENT Or TTF_CENTERTIP Or TTF_IDISHWND Or TTF_SUBCLASS
                Else
                    .lFlags = (TTF_TRANSPARENT Or TTF_CENTERTIP Or TTF_IDISHWND Or TTF_TRACK)
                End If
            Else
                If Not (m_PopupOnDemand) Then
                    .lFlags = (TTF_TRANSPARENT Or TTF_IDISHWND Or TTF_SUBCLASS)
                Else
                    .lFlags = (TTF_TRANSPARENT Or TTF_IDISHWND Or TTF_TRACK)
                End If
            End If
            .hwnd = m_lParentHwnd
            ' With TTF_IDISHWND the id is the control's window handle, so the tool covers that
            ' whole window and needs no rectangle.
            .lId = m_lParentHwnd
            .hInstance = 0
            .text = m_TipText
            .lSize = Marshal.SizeOf(ti)
        End With

        '/* add tip to control */

        SendMessageBT(m_lTTHwnd, TTM_ADDTOOLA, 0, ti)

        ' Assigning the fields to their own properties reuses each setter's send logic on the new
        ' window.
        Title = _Title
        MaxWidth = _MaxWidth

        ' Zero colours, times and Nothing fonts are skipped, so the tooltip control's defaults
        ' remain for them.
        If (m_BackColor <> 0) Then
            BackColor = m_BackColor
        End If

        If (m_ForeColor <> 0) Then
            ForeColor = m_ForeColor
        End If

        '/* set length of time tip will appear */

        If (m_VisibleTime <> 0) Then
            VisibleTime = m_VisibleTime
        End If

        '/* set time delay for tip appearance */

        If (m_DelayTime <> 0) Then
            DelayTime = m_DelayTime
        End If

        If Not (m_TipFont Is Nothing) Then
            TipFont = m_TipFont
        End If
    End Sub
    'destroy
    Public Sub Destroy()
        ' Detaches every handler Show attached, then destroys the window. It runs from mouse, move
        ' and closing events as well as from callers.
        If Control IsNot Nothing Then
            RemoveHandler Control.MouseDown, AddressOf parent_mousedown
            ' Show attaches these handlers only to a Form or UserControl parent.
            If TypeOf (controlParent) Is Form Then
                RemoveHandler DirectCast(controlParent, Form).MouseDown, AddressOf parent_mousedown

                RemoveHandler DirectCast(controlParent, Form).FormClosing, AddressOf parent_EventArgs
                RemoveHandler DirectCast(controlParent, Form).Move, AddressOf parent_EventArgs
                RemoveHandler DirectCast(controlParent, Form).MouseMove, AddressOf parent_mousemove
            ElseIf TypeOf (controlParent) Is UserControl Then
                RemoveHandler DirectCast(controlParent, UserControl).MouseDown, AddressOf parent_mousedown
                RemoveHandler DirectCast(controlParent, UserControl).Move, AddressOf parent_EventArgs
                RemoveHandler DirectCast(controlParent, UserControl).MouseMove, AddressOf parent_mousemove
            End If
            Control = Nothing
            controlParent = Nothing

        End If
        '/* destroy tooltip window */
        If (m_lTTHwnd) Then
            Call DestroyWindow(m_lTTHwnd)
            ' Zeroing the handle makes later setters store values without sending them.
            m_lTTHwnd = 0
        End If

    End Sub

    ''' <summary>
    ''' Closes the tip on a parent mouse move only once the minimum display time has elapsed. When
    ''' MinDisplayTime is zero or less, mouse moves never close it.
    ''' </summary>
    Private Sub parent_mousemove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not (minDisplayTimer.Enabled) AndAlso _MinDisplayTime > 0 Then
            Destroy()
        End If
    End Sub

    ''' <summary>
    ''' Gives callers the same test parent_mousemove uses, so they can close the tip on their own
    ''' events.
    ''' </summary>
    Public Sub DestroyIfMinDisplayTimeElapsed()
        If Not (minDisplayTimer.Enabled) AndAlso _MinDisplayTime > 0 Then
            Destroy()
        End If
    End Sub

    Private Sub parent_mousedown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Destroy()
    End Sub

    Private Sub parent_EventArgs(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Destroy()
    End Sub

    ''' <summary>
    ''' Elapsed comes on a thread-pool thread because no SynchronizingObject is set. It only stops
    ''' the timer, and Enabled turning false is the signal read elsewhere.
    ''' </summary>
    Private Sub minDisplayTimer_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs)
        minDisplayTimer.Stop()
    End Sub

    Public Function CanExtend(ByVal extendee As Object) As Boolean Implements System.ComponentModel.IExtenderProvider.CanExtend
        ' Accepts any Control and turns down every other object.
        If TypeOf extendee Is Control And Not TypeOf extendee Is ManualToolTip Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Attached only to controls registered by SetToolTip; it keeps each tool rectangle in step
    ''' with the control's size.
    ''' </summary>
    Private Sub Control_Resize(ByVal sender As Object, ByVal e As EventArgs)
        ti.hwnd = DirectCast(sender, Control).Handle
        ' The stored tool info for this control is read first, so only the rectangle changes when
        ' it is written back. The text buffer is the control's own text, so the copied text fits.
        ti.text = tooltexts(sender)
        SendMessageBT(m_lTTHwnd, TTM_GETTOOLINFO, 0, ti)
        ti.lpRect = DirectCast(sender, Control).ClientRectangle
        SendMessageBT(m_lTTHwnd, TTM_SETTOOLINFO, 0, ti)
    End Sub

    ''' <summary>
    ''' Passed by reference to ClientToScreen, which rewrites X and Y in place as screen
    ''' coordinates.
    ''' </summary>
    Private Structure POINTAPI
        Public X As Integer
        Public Y As Integer
    End Structure

    Private Structure RECT
        Dim left_Renamed As Integer
        Dim top As Integer
        Dim right_Renamed As Integer
        Dim bottom As Integer
    End Structure

    ''' <summary>
    ''' Field order follows the Win32 TOOLINFO layout. lSize must hold Marshal.SizeOf of the
    ''' structure so the tooltip control accepts it.
    ''' </summary>
    Private Structure TOOLINFO
        Dim lSize As Integer
        Dim lFlags As Integer
        Dim hwnd As Integer
        Dim lId As Integer
        ''' <summary>
        ''' A Rectangle marshals as X, Y, Width and Height, which the control reads as left, top,
        ''' right and bottom. This works here because ClientRectangle starts at 0, 0: a 120 by 30
        ''' client gives 0, 0, 120, 30.
        ''' </summary>
        Dim lpRect As Rectangle
        Dim hInstance As Integer
        Dim text As String
        Dim lParam As Integer
    End Structure

End Class
