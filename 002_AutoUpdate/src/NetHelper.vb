' Checks that a URL answers a request with a readable response whose first byte is not zero or
' missing. Failure reasons go back through message, which is left as the caller passed it when the
' check succeeds.
Imports System.Net

Public Class NetHelper
    ''' <summary>
    ''' 指定した URL を検査します。
    ''' </summary>
    ''' <param name="url">検査する URL。</param>
    ''' <param name="message">正常ではないときの理由。</param>
    ''' <returns>正常なら True。</returns>
    Public Shared Function TestUrl(url As String, ByRef message As String) As Boolean
        Dim result As Boolean = False
        If Not String.IsNullOrEmpty(url) Then
            Dim request As WebRequest = Nothing
            Dim response As WebResponse = Nothing
            Dim stream As IO.Stream = Nothing
            Try
                request = WebRequest.Create(url)
                response = request.GetResponse()
                stream = response.GetResponseStream()
                ' ReadByte returns -1 at the end of the stream, so an empty response fails the
                ' check. A first byte of zero also fails.
                If Not stream.CanRead OrElse stream.ReadByte() <= 0 Then
                    message = Misc.GetText(&H300)
                Else
                    result = True
                End If
            Catch ex As Exception
                ' Any failure while creating, sending or reading the request is reported with the
                ' exception's own message.
                message = ex.Message
                result = False
            Finally
                ' The stream, response and request are released in reverse order of creation, and
                ' only those that were actually created.
                If stream IsNot Nothing Then
                    stream.Close()
                    stream.Dispose()
                End If
                If response IsNot Nothing Then
                    response.Close()
                End If
                If request IsNot Nothing Then
                    request.Abort()
                End If
            End Try
        Else
            ' An empty or null URL is rejected without making any request.
            message = Misc.GetText(&H35A)
        End If
        Return result
    End Function
End Class
