' Declares Windows constants, a notification-filter layout and native entry points for registering
' a window or service handle to receive WM_DEVICECHANGE messages about device arrival and removal.
Imports System.Runtime.InteropServices
Public Class Win32
    ''' <summary>
    ''' The wParam of this message carries the DBT_ codes below.
    ''' </summary>
    Public Const WM_DEVICECHANGE As Integer = &H219
    Public Const WM_CREATE As Integer = &H1
    Public Const WM_DESTROY As Integer = &H2
    Public Const WM_SETFOCUS As Integer = &H7
    Public Const DBT_DEVICEARRIVAL As Integer = &H8000
    Public Const DBT_DEVICEREMOVECOMPLETE As Integer = &H8004

    Public Const DEVICE_NOTIFY_WINDOW_HANDLE As Integer = 0
    Public Const DEVICE_NOTIFY_SERVICE_HANDLE As Integer = 1
    Public Const DEVICE_NOTIFY_ALL_INTERFACE_CLASSES As Integer = 4

    Public Const DBT_DEVTYP_DEVICEINTERFACE As Integer = 5
    Public Shared GUID_DEVINTERFACE_USB_DEVICE As Guid

    ''' <summary>
    ''' Sequential layout keeps the fields in declared order so an instance can be marshaled to
    ''' unmanaged memory and passed as NotificationFilter, with dbcc_size set to the marshaled size.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class DEV_BROADCAST_DEVICEINTERFACE
        Public dbcc_size As Integer
        Public dbcc_devicetype As Integer
        Public dbcc_reserved As Integer
        Public dbcc_classguid As Guid
        ''' <summary>
        ''' Stands at the start of the variable-length device name that Windows writes after the
        ''' fixed fields.
        ''' </summary>
        Public dbcc_name As Short
    End Class

    ''' <summary>
    ''' Returns IntPtr.Zero on failure, and GetLastError then gives the reason.
    ''' </summary>
    Public Declare Function RegisterDeviceNotification Lib "user32.DLL" _
  Alias "RegisterDeviceNotification" (ByVal IntPtr As IntPtr, _
         ByVal NotificationFilter As IntPtr, ByVal Flags As Integer) As IntPtr

    Public Declare Function UnregisterDeviceNotification Lib "user32.DLL" _
       Alias "UnregisterDeviceNotification" (ByVal IntPtr As IntPtr) As IntPtr

    <DllImport("kernel32.DLL", EntryPoint:="GetLastError")> _
    Public Shared Function GetLastError() As Int32
    End Function
End Class
