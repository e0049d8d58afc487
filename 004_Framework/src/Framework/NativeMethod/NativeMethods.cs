/*
 * Declares the Win32 and GDI+ entry points, constants and structs that the framework's controls
 * and helpers call through P/Invoke. The structs use sequential layout so they match the native
 * layouts passed by ref: POINT, SIZE and RECT hold 32-bit ints, and BlendFunction is packed to
 * single bytes. The SendMessage overloads share one entry point but marshal their arguments
 * differently, as pointers, a bool and a Unicode string, or a balloon tip struct. DCs from GetDC
 * and CreateCompatibleDC, and objects selected into them, belong to the caller and are released
 * with ReleaseDC, DeleteDC and DeleteObject.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Text;

namespace Framework.NativeMethod
{
    /// <summary>
    /// Windows (user32, gdi32, shell32, kernel32) and GDI+ declarations used by the extensions.
    /// </summary>
    public static class NativeMethods
    {
        /// <summary>
        /// A HandleRef for the null handle, for calls that take an optional HandleRef such as
        /// RedrawWindow's region.
        /// </summary>
        public static readonly HandleRef NullHandleRef = new HandleRef(null, IntPtr.Zero);

        /// <summary>
        /// Answers a window can give to a hit test: the client area, or an edge or corner of a
        /// resizable frame.
        /// </summary>
        public enum HitTests
        {
            HTCLIENT = 1,
            HTLEFT = 10,
            HTRIGHT = 11,
            HTTOP = 12,
            HTTOPLEFT = 13,
            HTTOPRIGHT = 14,
            HTBOTTOM = 15,
            HTBOTTOMLEFT = 16,
            HTBOTTOMRIGHT = 17
        }

        /// <summary>
        /// Message ids for SendMessage; the cue banner and balloon tip ids go with the string and
        /// EDITBALLOONTIP overloads below.
        /// </summary>
        public enum WindowMessages : uint
        {
            WM_SETREDRAW = 0x000B,
            EM_SETCUEBANNER = 0x1501,
            EM_SHOWBALLOONTIP = 0x1503,
            CB_SETCUEBANNER = 0x1703
        }

        /// <summary>
        /// Combined with bitwise or; for example, Invalidate | Erase | AllChildren | Frame repaints
        /// a window, its frame and its children.
        /// </summary>
        [Flags]
        public enum RedrawWindows : uint
        {
            Invalidate = 0x0001,
            Erase = 0x0004,
            AllChildren = 0x0080,
            Frame = 0x0400
        }

        /// <summary>
        /// ULW_ALPHA makes UpdateLayeredWindow blend with its BlendFunction argument.
        /// </summary>
        public enum UpdateLayeredWindowFlags : uint
        {
            ULW_ALPHA = 0x00000002
        }

        public enum OpenFolderAndSelectItems : uint
        {
            None = 0
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct POINT
        {
            /// <summary>
            /// The origin, for calls that take a zero offset point by ref.
            /// </summary>
            public static readonly POINT Empty = new POINT(0, 0);
            public int X;
            public int Y;

            public POINT(int x, int y)
            {
                X = x;
                Y = y;
            }

            /// <summary>
            /// Explicit because it copies a System.Drawing.Point into the native layout.
            /// </summary>
            public static explicit operator POINT(Point point)
            {
                return new POINT(point.X, point.Y);
            }
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct SIZE
        {
            public int cx;
            public int cy;

            public SIZE(int cx, int cy)
            {
                this.cx = cx;
                this.cy = cy;
            }

            public static explicit operator SIZE(Size size)
            {
                return new SIZE(size.Width, size.Height);
            }
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct RECT
        {
            public int Left;
            public int Top;
            public int Right;
            public int Bottom;

            /// <summary>
            /// Location and Size turn the native edges into a point and a width and height; edges
            /// 10, 20, 110, 70 give a 100 by 50 size.
            /// </summary>
            public Point Location
            {
                get { return new Point(Left, Top); }
            }

            public Size Size
            {
                get { return new Size(Right - Left, Bottom - Top); }
            }
        }

        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        public struct EDITBALLOONTIP
        {
            /// <summary>
            /// cbStruct must hold the struct's marshaled size before it is sent, so the control can
            /// check which layout it got.
            /// </summary>
            public int cbStruct;
            public string pszTitle;
            public string pszText;
            public int ttiIcon;
        }

        /// <summary>
        /// Pack = 1 keeps the four bytes adjacent, as the native BLENDFUNCTION expects when passed
        /// by ref.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct BlendFunction
        {
            public byte BlendOp;
            public byte BlendFlags;
            public byte SourceConstantAlpha;
            public byte AlphaFormat;
        }

        /// <summary>
        /// A DC got here must be given back through ReleaseDC with the same window handle.
        /// </summary>
        [DllImport("user32.dll")]
        public static extern IntPtr GetDC(IntPtr hWnd);

        [DllImport("user32.dll")]
        public static extern int ReleaseDC(IntPtr hWnd, IntPtr hDC);

        /// <summary>
        /// A memory DC from here is freed with DeleteDC, not ReleaseDC.
        /// </summary>
        [DllImport("gdi32.dll")]
        public static extern IntPtr CreateCompatibleDC(IntPtr hDC);

        [DllImport("gdi32.dll")]
        public static extern bool DeleteDC(IntPtr hdc);

        /// <summary>
        /// Returns the object that was selected before; putting it back before DeleteDC frees the
        /// new object for DeleteObject.
        /// </summary>
        [DllImport("gdi32.dll")]
        public static extern IntPtr SelectObject(IntPtr hDC, IntPtr hObject);

        [DllImport("gdi32.dll")]
        public static extern bool DeleteObject(IntPtr hObject);

        /// <summary>
        /// SetLastError lets a false result be explained through Marshal.GetLastWin32Error.
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        public static extern bool GetWindowRect(IntPtr hWnd, ref RECT lpRect);

        /// <summary>
        /// Draws the source DC onto a layered window at pptDst with size psize, blending by pblend
        /// when ULW_ALPHA is given.
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        public static extern bool UpdateLayeredWindow(IntPtr hwnd, IntPtr hdcDst, ref POINT pptDst, ref SIZE psize,
            IntPtr hdcSrc, ref POINT pptSrc, uint crKey, ref BlendFunction pblend, UpdateLayeredWindowFlags dwFlags);

        /// <summary>
        /// HandleRef keeps the owning object alive until the native call returns.
        /// </summary>
        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        public static extern IntPtr SendMessage(HandleRef hWnd, WindowMessages msg, IntPtr wParam, IntPtr lParam);

        /// <summary>
        /// Used for cue banners: wParam true keeps the banner shown while the control has focus,
        /// and the string is marshaled as Unicode.
        /// </summary>
        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        public static extern IntPtr SendMessage(HandleRef hWnd, WindowMessages msg, bool wParam, string lParam);

        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        public static extern IntPtr SendMessage(HandleRef hWnd, WindowMessages msg, IntPtr wParam, ref EDITBALLOONTIP lParam);

        /// <summary>
        /// Finds a child window by class name, such as the edit box inside a combo box.
        /// </summary>
        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        public static extern IntPtr FindWindowEx(IntPtr hwndParent, IntPtr hwndChildAfter, string lpszClass, string lpszWindow);

        [DllImport("user32.dll")]
        public static extern bool RedrawWindow(HandleRef hWnd, IntPtr lprcUpdate, HandleRef hrgnUpdate, RedrawWindows flags);

        /// <summary>
        /// Returns a GDI+ status code, 0 for success.
        /// </summary>
        [DllImport("gdiplus.dll", ExactSpelling = true, CharSet = CharSet.Unicode)]
        public static extern int GdipDrawImageRectRect(HandleRef graphics, HandleRef image, float dstx, float dsty,
            float dstwidth, float dstheight, float srcx, float srcy, float srcwidth, float srcheight, int srcunit,
            HandleRef imageAttributes, Graphics.DrawImageAbort callback, HandleRef callbackdata);

        /// <summary>
        /// Builds an item id list for a path; the result is native memory the caller must free
        /// after the shell call.
        /// </summary>
        [DllImport("shell32.dll", CharSet = CharSet.Unicode)]
        public static extern IntPtr ILCreateFromPath(string pszPath);

        /// <summary>
        /// Opens pidlFolder in Explorer and selects the cidl items in apidl.
        /// </summary>
        [DllImport("shell32.dll")]
        public static extern int SHOpenFolderAndSelectItems(IntPtr pidlFolder, uint cidl, IntPtr[] apidl,
            OpenFolderAndSelectItems dwFlags);

        /// <summary>
        /// Copies at most nSize characters of one INI value into lpReturnedString and returns the
        /// count copied; lpDefault is used when the key is absent.
        /// </summary>
        [DllImport("kernel32.dll", CharSet = CharSet.Unicode)]
        public static extern int GetPrivateProfileString(string lpAppName, string lpKeyName, string lpDefault,
            StringBuilder lpReturnedString, int nSize, string lpFileName);

        /// <summary>
        /// Writes one INI value; a null lpString deletes the key and a null lpKeyName deletes the
        /// whole section.
        /// </summary>
        [DllImport("kernel32.dll", CharSet = CharSet.Unicode)]
        public static extern bool WritePrivateProfileString(string lpAppName, string lpKeyName, string lpString,
            string lpFileName);
    }
}
