' Shared helpers that turn strings into JSON objects, URIs, query-string dictionaries and window
' sizes, and turn collections back into query strings. The regex helpers return the first match, a
' chain of narrowing matches, all matches, or one group of the first match. Most methods catch
' their own exceptions and return Nothing, an empty string, an empty dictionary or Size.Empty
' instead, so callers must test the result rather than catch errors.
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports System.IO.Compression
Imports System.Web
Imports System.Net.Sockets
Imports System.Collections.Specialized
Imports Newtonsoft.Json.Linq

Partial Public Class Utils
    Public Shared Function ParseJson(str As String) As JObject
        Try
            If Not String.IsNullOrEmpty(str) Then
                ' TryCast yields Nothing for valid JSON that is not an object, such as an array
                ' "[1,2]" or a bare number.
                Return TryCast(Newtonsoft.Json.JsonConvert.DeserializeObject(str), JObject)
            End If
        Catch ex As Exception
            Return Nothing
        End Try
        Return Nothing
    End Function

    Public Shared Function ParseQueryStringFromDictionary(Params As Dictionary(Of Object, Object)) As String
        Try
            Dim values As New List(Of String)()
            ' Keys are read as String, so a non-string key throws and the whole result falls back
            ' to String.Empty; only values are URL-encoded, while keys are written as they stand.
            For Each key As String In Params.Keys
                values.Add(key & "=" & HttpUtility.UrlEncode(Params(key)))
            Next
            Return String.Join("&", values.ToArray())
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Shared Function ParseQueryStringFromNameValueCollection(Params As NameValueCollection) As String
        Try
            Dim values As New List(Of String)()
            For Each key As String In Params
                ' Unlike the dictionary overload, neither keys nor values are encoded here.
                values.Add(key & "=" & Params(key))
            Next
            Return String.Join("&", values.ToArray())
        Catch
            Return String.Empty
        End Try
    End Function

    Public Shared Function ParseQueryStringToDictionary(str As String) As Dictionary(Of Object, Object)
        Try
            ' Any parsing failure yields an empty dictionary rather than Nothing.
            Return NameValueCollectionToDictionary(System.Web.HttpUtility.ParseQueryString(str), True)
        Catch ex As Exception
            Return New Dictionary(Of Object, Object)()
        End Try
    End Function

    Public Shared Function ParseUrl(url As String) As System.Uri
        Try
            If Not String.IsNullOrEmpty(url) Then
                ' Relative or malformed text throws inside Uri and yields Nothing.
                Return New Uri(url)
            End If
        Catch ex As Exception
            Return Nothing
        End Try
        Return Nothing
    End Function

    Public Shared Function ParseWindowSize(m_size As String, Optional min_size As Size = Nothing) As Size
        ' Expects "WxH" with a lowercase x, so "800x600" gives Size(800, 600) and "800X600" gives
        ' Size.Empty. Text after a second x is ignored, so "800x600x2" still gives 800 by 600.
        If Not String.IsNullOrEmpty(m_size) AndAlso m_size.Contains("x") Then
            Dim w As Integer = 0, h As Integer = 0
            Dim ok As Boolean = Integer.TryParse(m_size.Split("x"c)(0), w)
            If ok Then
                If Integer.TryParse(m_size.Split("x"c)(1), h) AndAlso w > 0 AndAlso h > 0 Then
                    ' An omitted min_size equals the default Size of 0 by 0, meaning no minimum
                    ' applies; with min_size 1024x768, "800x600" fails the width test and returns
                    ' Size.Empty.
                    Dim ok2 As Boolean = min_size = New Size()
                    If ok2 Then
                        Return New Size(w, h)
                    ElseIf w < min_size.Width OrElse h < min_size.Height Then
                        Return Size.Empty
                    Else
                        Return New Size(w, h)
                    End If
                End If
            End If
        End If
        Return Size.Empty
    End Function

    Public Shared Function RegexGet(content As String, regexp As String, Optional IgnoreCase As Boolean = True) As String
        Try
            ' Returns on the first match; String.Empty means either no match or an invalid
            ' pattern.
            For Each m As Match In Regex.Matches(content, regexp, CType(IIf(IgnoreCase, RegexOptions.IgnoreCase, RegexOptions.None), RegexOptions))
                Return m.ToString()
            Next
        Catch
        End Try
        Return String.Empty
    End Function

    Public Shared Function RegexGet(content As String, regexps As String(), Optional IgnoreCase As Boolean = True) As String
        Try
            ' Each pattern runs on the previous pattern's first match, narrowing step by step. A
            ' pattern that finds nothing leaves content unchanged, so if no pattern matches, the
            ' original input comes back.
            For Each regexp As String In regexps
                For Each m As Match In Regex.Matches(content, regexp, CType(IIf(IgnoreCase, RegexOptions.IgnoreCase, RegexOptions.None), RegexOptions))
                    content = m.ToString()
                    Exit For
                Next
            Next
            Return content
        Catch
            Return ""
        End Try
    End Function

    Public Shared Function RegexGetAll(content As String, regexp As String, Optional IgnoreCase As Boolean = True) As String()
        Dim list As New List(Of String)()
        ' There is no Try here, so an invalid pattern or null content throws to the caller.
        For Each m As Match In Regex.Matches(content, regexp, CType(IIf(IgnoreCase, RegexOptions.IgnoreCase, RegexOptions.None), RegexOptions))
            list.Add(m.ToString())
        Next
        Return list.ToArray()
    End Function

    Public Shared Function RegexGetGroup(content As String, regexp As String, groupIndex As Integer, Optional IgnoreCase As Boolean = True) As String
        Try
            For Each m As Match In Regex.Matches(content, regexp, CType(IIf(IgnoreCase, RegexOptions.IgnoreCase, RegexOptions.None), RegexOptions))
                ' Group 0 is the whole match. A negative index skips every match and ends with
                ' String.Empty.
                If groupIndex >= 0 Then
                    Dim gc As GroupCollection = m.Groups
                    If gc IsNot Nothing AndAlso gc.Count >= groupIndex Then
                        Return gc(groupIndex).ToString()
                    End If
                End If
            Next
        Catch
        End Try
        Return String.Empty
    End Function
End Class
