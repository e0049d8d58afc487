' Supports an updater with three file and version helpers, each of which reports any failure as
' False instead of throwing: deleting a file, opening one through the shell, and comparing the
' downloaded version with the current one.
Imports System.IO
Imports System

Imports System.Windows.Forms
Public Class AutoUpdate
    ''check file exist
    Public Shared Function CheckFileDelete(ByVal fileName As String) As Boolean
        Try
            If (File.Exists(fileName) = True) Then
                ' False covers both a missing file and a failed delete.
                File.Delete(fileName)
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function
    ''check file open
    Public Shared Function CheckFileOpen(ByVal fileName As String) As Boolean
        Try
            If (File.Exists(fileName) = True) Then
                ' The launch result is not checked, so True only means the file existed.
                WinApi.ShellExecute(IntPtr.Zero, "open", fileName, vbNullString, vbNullString, 1)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''check whether DownloadVersion is newer than Version
    Public Shared Function CheckUpdate() As Boolean
        Try
            ' The parts are compared as numbers, so "1.2.10" beats "1.2.9"; malformed strings
            ' throw and give False.
            Return New Version(UpdateInfo.DownloadVersion) > New Version(UpdateInfo.Version)
        Catch
            Return False
        End Try
    End Function
End Class
