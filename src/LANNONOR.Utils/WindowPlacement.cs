using System;
using System.Runtime.InteropServices;

namespace LANNONOR.Utils
{
    [Guid("5CFD914C-B0D9-4B30-815D-1625318CF9ED")]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class WindowPlacement
    {

        #region Structure Definitions go here
        // For http://msdn.microsoft.com/en-us/library/ms633496(VS.85).aspx
        // Contains information about the placement of a window on the screen.
        struct Win32WindowPlacement
        {
            /// <summary>
            /// The length of the structure, in bytes. Before calling the GetWindowPlacement or SetWindowPlacement functions, set this member to sizeof(WINDOWPLACEMENT). 
            /// GetWindowPlacement and SetWindowPlacement fail if this member is not set correctly.
            /// </summary>
            public uint length;

            /// <summary>
            /// Specifies flags that control the position of the minimized window and the method by which the window is restored. 
            /// can pass WPF_!FLAG_SETMINPOSITION or WPF_RESTORETOMAXIMIZED so don't read only ^_^
            /// </summary>
            public uint flags;

            /// <summary>
            /// The current show state. Can be SW_HIDE, SW_MINIMIZED, SW_RESTORE, SW_SHOW, SW_SHOWMAXIMIZED, SW_SHOWMINIMIZED, SW_SHOWMINNOACTIVE, SW_SHOWNA, SW_SHOWNOACTIVATE, SW_SHOWNORMAL
            /// </summary>
            public uint showCmd;

            /// <summary>
            /// The coordinates of the window's upper-left corner when the window is minimized.
            /// </summary>
            public Win32Point minPosition;

            /// <summary>
            /// The coordinates of the window's upper-left corner when the window is maximized.
            /// </summary>
            public Win32Point maxPosition;

            /// <summary>
            /// The window's coordinates when the window is in the restored position. Location x and y are in the restored size/position.
            /// </summary>
            public Win32Rect normalPosition;

            /// <summary>
            /// Constructs a Win32WindowPlacement object.
            /// </summary>
            public Win32WindowPlacement(uint length, uint flags, uint showCmd,
                Win32Point minPosition, Win32Point maxPosition, Win32Rect normalPosition)
            {
                this.length = length;
                this.flags = flags;
                this.showCmd = showCmd;
                this.minPosition = minPosition;
                this.maxPosition = maxPosition;
                this.normalPosition = normalPosition;
            }
        }

        /// <summary>
        /// Points aren't used by any Windows Placement Win32 functions, but the Win32WindowPlacement struct contains two of these.
        /// </summary>
        struct Win32Point
        {
            public int x;
            public int y;
            public Win32Point(int x, int y)
            {
                this.x = x;
                this.y = y;
            }
        }

        /// <summary>
        ///  Rectangles are members of the Win32WindowPlacement struct and are used in a few Win32 functions.
        /// </summary>
        struct Win32Rect
        {
            /// <summary>
            /// Field order must stay left, top, right, bottom because the struct is filled directly
            /// by user32 as a RECT; reordering would swap the coordinates that come back.
            /// </summary>
            public int left;
            public int top;
            public int right;
            public int bottom;
            /// <summary>
            /// Parameters arrive as top, left, bottom, right, but they are assigned by name, so the
            /// field order above is unaffected.
            /// </summary>
            public Win32Rect(int top, int left, int bottom, int right)
            {
                this.top = top;
                this.left = left;
                this.bottom = bottom;
                this.right = right;
            }
            public int Width
            {
                get
                {
                    // Right is exclusive, so left 100 and right 900 give a width of 800.
                    return right - left;
                }
            }

            public int Height
            {
                get
                {
                    // Height follows the same rule: top 50 and bottom 650 give 600.
                    return bottom - top;
                }
            }
        }
        #endregion

        #region P/Invoke declarations go here
        /// <summary>
        /// The managed method of the same name differs only by return type and parameter type, so
        /// calls with an IntPtr and a ref argument resolve here.
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        static extern bool GetWindowPlacement(IntPtr hWnd, ref Win32WindowPlacement placementInfo);
        [DllImport("user32.dll", SetLastError = true)]
        static extern bool GetClientRect(IntPtr hWnd, out Win32Rect rect);
        #endregion

        #region Methods and fields go here

        int _Top;
        int _Left;
        int _Width;
        int _Height;
        int _ClientWidth;
        int _ClientHeight;
        public int Top{
            get
            {
                return _Top;
            }
        }
        public int Left
        {
            get
            {
                return _Left;
            }
        }
        public int Width
        {
            get
            {
                return _Width;
            }
        }
        public int Height
        {
            get
            {
                return _Height;
            }
        }
        /// <summary>
        /// Unlike the placement values, the client size can also be set by callers and is
        /// overwritten on the next GetAll.
        /// </summary>
        public int ClientWidth
        {
            get
            {
                return _ClientWidth;
            }
            set
            {
                _ClientWidth = value;
            }
        }
        public int ClientHeight
        {
            get
            {
                return _ClientHeight;
            }
            set
            {
                _ClientHeight = value;
            }
        }

        /// <summary>
        /// Hidden from COM because IntPtr is not usable by COM clients; they go through GetAll
        /// instead.
        /// </summary>
        [System.Runtime.InteropServices.ComVisible(false)]
        public void GetWindowPlacement(IntPtr hWnd)
        {
            Win32WindowPlacement p = new Win32WindowPlacement();
            p.length = (uint)Marshal.SizeOf(p);
            // Only the restored rectangle is read, so a minimized or maximized window still
            // reports the place it returns to on restore. A failed call throws rather than
            // reporting zeros.
            if (!GetWindowPlacement(hWnd, ref p)) throw new System.ComponentModel.Win32Exception();

            _Top= p.normalPosition.top;
            _Left = p.normalPosition.left;
            // Width and height are taken from the restored rectangle, not the current on-screen
            // size.
            _Height= p.normalPosition.Height;
            _Width= p.normalPosition.Width;
        }
        [System.Runtime.InteropServices.ComVisible(false)]
        public void GetClientRect(IntPtr hWnd)
        {
            Win32Rect c;
            // The client rectangle is relative to the window, with left and top at zero, so only
            // its size is kept.
            if (!GetClientRect(hWnd, out c)) throw new System.ComponentModel.Win32Exception();

            _ClientHeight = c.Height;
            _ClientWidth = c.Width;
        }

        /// <summary>
        /// The int handle is widened to IntPtr for both calls. GetWindowPlacement runs first, then
        /// GetClientRect, and each call overwrites only its own fields.
        /// </summary>
        public void GetAll(int hWnd)
        {
            GetWindowPlacement(new IntPtr(hWnd));
            GetClientRect(new IntPtr(hWnd));
        }
        #endregion
    }
}
