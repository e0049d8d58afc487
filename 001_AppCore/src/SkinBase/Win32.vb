Imports System.Runtime.InteropServices

Namespace SkinBase
    ''' <summary>
    ''' The Windows functions and structures the layered and skinned forms call (user32 and gdi32).
    ''' </summary>
    Public NotInheritable Class Win32

        ''' <summary>
        ''' Matches the native POINT layout of two 32-bit integers, x then y, so UpdateLayeredWindow
        ''' can read it through a ByRef pointer as the window position or the source origin.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Public Structure Point
            Public x As Integer
            Public y As Integer

            Public Sub New(ByVal x As Integer, ByVal y As Integer)
                Me.x = x
                Me.y = y
            End Sub
        End Structure

        ''' <summary>
        ''' Matches the native SIZE layout, with cx as the width and cy as the height, and is passed
        ''' by reference as the layered window's size.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Public Structure Size
            Public cx As Integer
            Public cy As Integer

            Public Sub New(ByVal cx As Integer, ByVal cy As Integer)
                Me.cx = cx
                Me.cy = cy
            End Sub
        End Structure

        ''' <summary>
        ''' Pack:=1 keeps these four bytes back to back in this order, because the native side reads
        ''' them by position; reordering the fields changes what each byte means.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, Pack:=1)>
        Public Structure BLENDFUNCTION
            Public BlendOp As Byte
            Public BlendFlags As Byte
            Public SourceConstantAlpha As Byte
            Public AlphaFormat As Byte
        End Structure

        ''' <summary>
        ''' A DC obtained here belongs to the window and must go back through ReleaseDC with the
        ''' same hWnd.
        ''' </summary>
        <DllImport("user32.dll", ExactSpelling:=True, SetLastError:=True)>
        Public Shared Function GetDC(ByVal hWnd As IntPtr) As IntPtr
        End Function

        <DllImport("user32.dll", ExactSpelling:=True)>
        Public Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' A memory DC created here is freed with DeleteDC, not ReleaseDC.
        ''' </summary>
        <DllImport("gdi32.dll", ExactSpelling:=True, SetLastError:=True)>
        Public Shared Function CreateCompatibleDC(ByVal hDC As IntPtr) As IntPtr
        End Function

        <DllImport("gdi32.dll", ExactSpelling:=True, SetLastError:=True)>
        Public Shared Function DeleteDC(ByVal hdc As IntPtr) As Boolean
        End Function

        ''' <summary>
        ''' Returns the object that was selected before; putting it back before the DC is deleted
        ''' leaves the DC as it was.
        ''' </summary>
        <DllImport("gdi32.dll", ExactSpelling:=True)>
        Public Shared Function SelectObject(ByVal hDC As IntPtr, ByVal hObject As IntPtr) As IntPtr
        End Function

        <DllImport("gdi32.dll", ExactSpelling:=True, SetLastError:=True)>
        Public Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
        End Function

        ''' <summary>
        ''' The W entry point is named explicitly, and the value at nIndex is read as a 32-bit
        ''' Integer; SetWindowLong below writes a changed value back.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="GetWindowLongW")>
        Public Shared Function GetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer
        End Function

        <DllImport("user32.dll", EntryPoint:="SetWindowLongW")>
        Public Shared Function SetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
        End Function

        <DllImport("user32.dll")>
        Public Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
        End Function

        ''' <summary>
        ''' The ByRef structures go to the native side as pointers; the call returns False on
        ''' failure, and because SetLastError is set, Marshal.GetLastWin32Error then gives the
        ''' reason.
        ''' </summary>
        <DllImport("user32.dll", ExactSpelling:=True, SetLastError:=True)>
        Public Shared Function UpdateLayeredWindow(ByVal hwnd As IntPtr, ByVal hdcDst As IntPtr, ByRef pptDst As Point, ByRef psize As Size, ByVal hdcSrc As IntPtr, ByRef pprSrc As Point, ByVal crKey As Integer, ByRef pblend As BLENDFUNCTION, ByVal dwFlags As Integer) As Boolean
        End Function

    End Class
End Namespace
