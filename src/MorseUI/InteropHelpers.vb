' The interop helpers that the ActiveX-hosted user controls call: MorseUI here, and SoundControls
' (033) and PriteLix (008), whose projects link this file. It has no Namespace statement, so each
' project compiles its own copy into its root namespace.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Stand-in for registering a user control as an ActiveX control. On Windows this writes the
''' control's keys under its CLSID in the registry; there is no COM registry under Mono, so both
''' calls only report the CLSID that would have been registered or removed.
''' </summary>
Friend Module ComRegistration

    Public Sub RegisterControl(ByVal t As Type)
        System.Diagnostics.Trace.WriteLine("RegisterControl: " & t.FullName & " CLSID {" & t.GUID.ToString() & "}: no COM registry here, nothing written")
    End Sub

    Public Sub UnregisterControl(ByVal t As Type)
        System.Diagnostics.Trace.WriteLine("UnregisterControl: " & t.FullName & " CLSID {" & t.GUID.ToString() & "}: no COM registry here, nothing removed")
    End Sub

End Module

Friend Module ActiveXControlHelpers

    ' An OLE colour whose high byte is &H80 names a system colour by its GetSysColor index in the
    ' low byte; any other is &H00BBGGRR.
    Private Const SystemColorFlag As Integer = &H80000000

    ' The system colours by GetSysColor index (COLOR_SCROLLBAR = 0 ... COLOR_MENUBAR = 30; 25 is
    ' not used).
    Private ReadOnly SystemColorByIndex() As KnownColor = { _
        KnownColor.ScrollBar, KnownColor.Desktop, KnownColor.ActiveCaption, KnownColor.InactiveCaption, _
        KnownColor.Menu, KnownColor.Window, KnownColor.WindowFrame, KnownColor.MenuText, _
        KnownColor.WindowText, KnownColor.ActiveCaptionText, KnownColor.ActiveBorder, KnownColor.InactiveBorder, _
        KnownColor.AppWorkspace, KnownColor.Highlight, KnownColor.HighlightText, KnownColor.Control, _
        KnownColor.ControlDark, KnownColor.GrayText, KnownColor.ControlText, KnownColor.InactiveCaptionText, _
        KnownColor.ControlLightLight, KnownColor.ControlDarkDark, KnownColor.ControlLight, KnownColor.InfoText, _
        KnownColor.Info, CType(0, KnownColor), KnownColor.HotTrack, KnownColor.GradientActiveCaption, _
        KnownColor.GradientInactiveCaption, KnownColor.MenuHighlight, KnownColor.MenuBar}

    Public Function GetColorFromOleColor(ByVal oleColor As Integer) As Color
        If (oleColor And &HFF000000) = SystemColorFlag Then
            Dim index As Integer = oleColor And &HFF
            If index < SystemColorByIndex.Length AndAlso SystemColorByIndex(index) <> 0 Then
                Return Color.FromKnownColor(SystemColorByIndex(index))
            End If
            Return Color.Empty
        End If
        Return Color.FromArgb(oleColor And &HFF, (oleColor >> 8) And &HFF, (oleColor >> 16) And &HFF)
    End Function

    Public Function GetOleColorFromColor(ByVal color As Color) As Integer
        If color.IsSystemColor Then
            Dim known As KnownColor = color.ToKnownColor()
            ' The button colours are the same system colours under their later names.
            Select Case known
                Case KnownColor.ButtonFace : known = KnownColor.Control
                Case KnownColor.ButtonHighlight : known = KnownColor.ControlLightLight
                Case KnownColor.ButtonShadow : known = KnownColor.ControlDark
            End Select
            Dim index As Integer = Array.IndexOf(SystemColorByIndex, known)
            If index >= 0 Then Return SystemColorFlag Or index
        End If
        Return color.R Or (CInt(color.G) << 8) Or (CInt(color.B) << 16)
    End Function

    ''' <summary>
    ''' Called when the user control itself loses focus. Inside a WinForms form the form raises the
    ''' control's Leave and validation; hosted by COM (no parent form) nothing does, so once focus
    ''' has left the control and all its children they are raised here, as the controls'
    ''' ValidationHandler does when a child loses focus.
    ''' </summary>
    Public Sub HandleFocus(ByVal control As UserControl)
        If control.ContainsFocus OrElse control.ParentForm IsNot Nothing Then Return
        Raise(control, "OnLeave", EventArgs.Empty)
        If control.CausesValidation Then
            Dim ce As New CancelEventArgs
            Raise(control, "OnValidating", ce)
            If ce.Cancel AndAlso control.ActiveControl IsNot Nothing Then
                control.ActiveControl.Focus()
            Else
                Raise(control, "OnValidated", EventArgs.Empty)
            End If
        End If
    End Sub

    Private Sub Raise(ByVal control As Control, ByVal method As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, New Object() {e})
    End Sub

    ''' <summary>
    ''' Hands the control's LostFocus to the handler, and that of every control inside it, now and
    ''' as they are added, so focus leaving any of them reaches the user control.
    ''' </summary>
    Public Sub WireUpHandlers(ByVal control As Control, ByVal handler As EventHandler)
        AddHandler control.LostFocus, handler
        AddHandler control.ControlAdded, Sub(sender As Object, e As ControlEventArgs) WireUpHandlers(e.Control, handler)
        For Each child As Control In control.Controls
            WireUpHandlers(child, handler)
        Next
    End Sub

End Module
