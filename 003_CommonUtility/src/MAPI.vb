Imports System.Runtime.InteropServices

''' <summary>
''' Simple MAPI（mapi32.dll）：用默认邮件程序打开新邮件窗口
''' </summary>
Public Class MAPI

    ''' <summary>
    ''' MAPI_LOGON_UI lets MAPI ask for a logon if needed, and MAPI_DIALOG opens the compose window
    ''' instead of sending at once; SendMailPopup passes both together.
    ''' </summary>
    Private Const MAPI_LOGON_UI As Integer = &H1
    Private Const MAPI_DIALOG As Integer = &H8
    ''' <summary>
    ''' Recipient class for a main To recipient.
    ''' </summary>
    Private Const MAPI_TO As Integer = 1

    ''' <summary>
    ''' It is declared as a Class, so passing it ByVal gives the native call a pointer to the
    ''' structure; the field order has to follow the native layout.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Class MapiMessage
        Public ulReserved As Integer
        Public lpszSubject As String
        Public lpszNoteText As String
        Public lpszMessageType As String
        Public lpszDateReceived As String
        Public lpszConversationID As String
        Public flFlags As Integer
        Public lpOriginator As IntPtr
        Public nRecipCount As Integer
        Public lpRecips As IntPtr
        Public nFileCount As Integer
        Public lpFiles As IntPtr
    End Class

    ''' <summary>
    ''' The message holds recipients only as a raw pointer, so this descriptor is copied into
    ''' unmanaged memory by hand.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Class MapiRecipDesc
        Public ulReserved As Integer
        Public ulRecipClass As Integer
        Public lpszName As String
        Public lpszAddress As String
        Public ulEIDSize As Integer
        Public lpEntryID As IntPtr
    End Class

    <DllImport("MAPI32.DLL", CharSet:=CharSet.Ansi)>
    Private Shared Function MAPISendMail(ByVal lhSession As IntPtr, ByVal ulUIParam As IntPtr, ByVal lpMessage As MapiMessage, ByVal flFlags As Integer, ByVal ulReserved As Integer) As Integer
    End Function

    ''' <summary>
    ''' 打开新邮件窗口，填好收件人（可为空）和主题
    ''' </summary>
    ''' <returns>MAPISendMail 的返回值：0 成功，1 用户取消，其他为错误码</returns>
    Public Function SendMailPopup(ByVal receiverAddress As String, ByVal subject As String) As Integer
        ' Unset fields stay Nothing or zero, which the native side reads as absent.
        Dim msg As New MapiMessage()
        msg.lpszSubject = subject
        If Not String.IsNullOrEmpty(receiverAddress) Then
            Dim recip As New MapiRecipDesc()
            recip.ulRecipClass = MAPI_TO
            recip.lpszName = receiverAddress
            ' The SMTP: prefix tells MAPI the address type; the bare address is used as the
            ' display name.
            recip.lpszAddress = "SMTP:" & receiverAddress
            msg.nRecipCount = 1
            ' Room for exactly one descriptor, matching nRecipCount of 1.
            msg.lpRecips = Marshal.AllocHGlobal(Marshal.SizeOf(recip))
            ' False is correct because the new block has no earlier content that needs freeing.
            Marshal.StructureToPtr(recip, msg.lpRecips, False)
        End If
        Try
            Return MAPISendMail(IntPtr.Zero, IntPtr.Zero, msg, MAPI_LOGON_UI Or MAPI_DIALOG, 0)
        Finally
            ' The Finally runs after a return or an exception, so the recipient block is released
            ' on both paths; without a recipient the pointer stays zero and nothing is freed.
            If msg.lpRecips <> IntPtr.Zero Then
                ' DestroyStructure frees the ANSI strings that StructureToPtr allocated, and
                ' FreeHGlobal then frees the block itself.
                Marshal.DestroyStructure(msg.lpRecips, GetType(MapiRecipDesc))
                Marshal.FreeHGlobal(msg.lpRecips)
            End If
        End Try
    End Function

End Class
