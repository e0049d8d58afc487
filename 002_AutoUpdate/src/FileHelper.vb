' Computes the MD5 hash of a file's contents and returns it as uppercase hex byte pairs joined by
' hyphens.
Imports System.Security.Cryptography
Imports System.IO

Public Class FileHelper

    Public Shared Function GetMD5ByFileName(ByVal fileName As String) As String
        Dim myStream As FileStream = Nothing
        Dim myMD5 As MD5
        Dim sResult As String = String.Empty

        Try
            ' These sharing flags let the file be read while other processes have it open for
            ' writing or deletion.
            myStream = New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read Or FileShare.Write Or FileShare.Delete)

            myMD5 = MD5.Create()

            sResult = BitConverter.ToString(myMD5.ComputeHash(myStream))
        Finally
            ' The stream is closed even when opening succeeds but hashing throws; exceptions still
            ' reach the caller.
            If (myStream Is Nothing) = False Then
                myStream.Close()
                myStream.Dispose()
            End If
        End Try

        Return sResult
    End Function

End Class
