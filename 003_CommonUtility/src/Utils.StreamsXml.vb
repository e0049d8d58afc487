' Shared helpers for converting between strings and UTF-8 streams, reading XML nodes, dictionaries
' and query collections with fallbacks, formatting URLs and versions, finding top-level windows
' through Win32 calls, building identifiers and timestamps, and writing an embedded resource to
' the temp folder. Most methods catch their own exceptions and return an empty or default value,
' so callers test the result rather than handle errors. ExtractResourceFile depends on
' SaveStreamToFile, returning a path only once that method reports success.
Imports System.Text
Imports System.IO
Imports System.Xml
Imports System.Web
Imports System.Collections.Specialized
Imports System.Runtime.InteropServices
Imports NativeInterop.NativeMethods

Partial Public Class Utils

    ''' <summary>
    ''' A Nothing argument makes GetBytes throw, which is caught here, so the caller receives
    ''' Nothing instead of an exception.
    ''' </summary>
    Public Shared Function GetStreamFromString(ByVal content As String) As Stream
        Try
            Return New MemoryStream(Encoding.UTF8.GetBytes(content))
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Shared Function GetStringFromStream(ByVal stream As Stream) As String
        Try
            If Not stream Is Nothing Then
                ' Reads from the stream's current position to its end. The reader is not disposed,
                ' so this call leaves the stream open.
                Return New StreamReader(stream, Encoding.UTF8).ReadToEnd
            End If
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' 获取时间戳
    ''' </summary>
    Public Shared Function GetTimestamp() As Long
        ' ToLocalTime shifts the 1970-01-01 epoch into local time, so subtracting it from local
        ' DateTime.Now gives whole seconds since the Unix epoch, rounded to the nearest second.
        Dim startTime As DateTime = TimeZone.CurrentTimeZone.ToLocalTime(New DateTime(1970, 1, 1))
        Dim timestamp As TimeSpan = DateTime.Now - startTime
        Return CLng(Math.Round(timestamp.TotalSeconds))
    End Function

    ''' <summary>
    ''' 获取本机唯一ID
    ''' </summary>
    Private Shared Function GetUid() As String
        Dim volumeSerial As Long = 0
        Dim maxComponentLength As Integer = 0
        Dim fileSystemFlags As Integer = 0
        Dim result As String
        Try
            Dim volumeName As String = New String(Chr(0), 255)
            Dim fileSystemName As String = New String(Chr(0), 255)
            ' Takes the root of the drive that holds the Windows system folder, so the serial
            ' comes from the boot volume.
            Dim rootPath As String = Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder.System))
            GetVolumeInformationA(rootPath, volumeName, 256, volumeSerial, maxComponentLength, fileSystemFlags, fileSystemName, 256)
            Dim serialText As String = CStr(volumeSerial)
            Dim volumeNameBuffer As StringBuilder = New StringBuilder(1024)
            Dim fileSystemNameBuffer As StringBuilder = New StringBuilder(1024)
            Dim bufferSize As Integer = volumeNameBuffer.Capacity
            Dim componentLength As Integer = 0
            Dim serialNumber As Integer = 0
            GetVolumeInformation(rootPath, volumeNameBuffer, bufferSize, serialNumber, componentLength, componentLength, fileSystemNameBuffer, bufferSize)
            ' Each hex character is swapped for its decimal character code, e.g. "a1" becomes "97"
            ' & "49" = "9749".
            Dim hexSerial As String = Convert.ToString(serialNumber, 16)
            Dim hexCodes As String = ""
            For index As Integer = 0 To hexSerial.Length - 1
                hexCodes = hexCodes & Asc(hexSerial.Substring(index, 1))
            Next
            Dim hash As String = MD5(serialText & hexCodes, 32)
            Dim hashCodes As String = ""
            ' The hash is turned into a digit string the same way, and its first 20 digits form
            ' the id. If the string is shorter than 20, Substring throws and the Catch returns an
            ' empty string.
            For index As Integer = 0 To hash.Length - 1
                hashCodes = hashCodes & Asc(hash.Substring(index, 1))
            Next
            Dim localId As String = hashCodes.Substring(0, 20)
            If String.IsNullOrEmpty(localId) Then
                localId = ""
            End If
            result = localId
        Catch ex As Exception
            result = ""
        End Try
        Return result
    End Function

    Public Shared Function GetUniqID() As String
        Dim id As String = Guid.NewGuid().ToString().ToUpper()
        Try
            ' Only the first hyphen is removed, e.g. "ABCDEF12-3456-..." becomes
            ' "ABCDEF123456-...". The other hyphens remain.
            Dim pre_id As String = id.Substring(0, id.IndexOf("-"))
            Dim length As Integer = id.IndexOf("-") + 1
            Dim suf_id As String = id.Substring(length)
            id = pre_id + suf_id

            Return id
        Catch ex As Exception
        End Try

        Return id

    End Function

    ''' <summary>
    ''' 获取URI的完整绝对路径
    ''' </summary>
    Public Shared Function GetUrlFullAbsolutePath(ByVal uri As Uri) As String
        Try
            Dim port As String = String.Empty
            If uri.Port <> 80 AndAlso uri.Port <> 443 Then
                port = ":" & uri.Port
            End If
            Return String.Format("{0}://{1}{2}{3}", uri.Scheme, uri.Host, port, uri.AbsolutePath)
        Catch ex As Exception
        End Try
        ' This is reached only if building the string threw.
        Return uri.GetLeftPart(UriPartial.Path)
    End Function

    Public Shared Function GetValueFromDictionary(ByVal dict As Dictionary(Of Object, Object), ByVal key As String, Optional ByVal default_value As Object = Nothing) As Object
        Dim value As Object = default_value
        If Not dict Is Nothing AndAlso dict.ContainsKey(key) Then value = dict(key)
        Return value
    End Function

    Public Shared Function GetValueFromNameValueCollection(ByVal nvc As NameValueCollection, ByVal key As String, Optional ByVal default_value As String = "") As String
        Dim result As String
        ' For a key with several values, the indexer returns them joined by commas. A missing key
        ' yields the default.
        If Not nvc Is Nothing AndAlso nvc(key) IsNot Nothing Then
            result = nvc(key)
        Else
            result = default_value
        End If
        Return result
    End Function

    Public Shared Function GetVer(ByVal ver As Version) As String
        Return String.Format("{0}.{1}.{2}", ver.Major, ver.Minor, ver.Build)
    End Function

    Public Shared Function GetVer(ByVal ver As String) As String
        ' A null or empty input is returned unchanged. Otherwise, the text matching four
        ' dot-separated numbers is taken from it.
        Return If(String.IsNullOrEmpty(ver), ver, RegexGet(ver, "\d+\.\d+\.\d+\.\d+", True))
    End Function

    Public Shared Function GetWindowsByClassName(ByVal className As String) As List(Of IntPtr)
        ' One buffer is reused for every window, and GetClassName overwrites it on each call.
        Dim sbClassName As StringBuilder = New StringBuilder(1024)
        Dim windowHandles As List(Of IntPtr) = New List(Of IntPtr)
        EnumWindows(New EnumWindowsProc(Function(handle As IntPtr, lparam As IntPtr)
                                            If handle <> IntPtr.Zero Then
                                                GetClassName(handle, sbClassName, sbClassName.Capacity)
                                                ' The match is exact and case-sensitive. Returning
                                                ' True keeps EnumWindows going over all top-level
                                                ' windows.
                                                If String.Compare(sbClassName.ToString(), className) = 0 Then
                                                    windowHandles.Add(handle)
                                                End If
                                            End If
                                            Return True
                                        End Function), IntPtr.Zero)
        Return windowHandles
    End Function

    Public Shared Function GetWindowTextByHandle(ByVal handle As IntPtr) As String
        Try
            ' One extra character leaves room for the terminating null.
            Dim sb As StringBuilder = New StringBuilder(GetWindowTextLength(handle) + 1)
            ' A zero return, from an empty title or a failure, is treated as False and gives an
            ' empty string.
            If GetWindowText(handle, sb, sb.Capacity) Then
                Return sb.ToString()
            End If
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function

    Public Shared Function GetXMLNodeAttributeValue(ByVal node As XmlNode, ByVal key As String, Optional ByVal defaultValue As String = "") As String
        Dim result As String
        If Not node Is Nothing Then
            Dim xmlAttribute As XmlAttribute = node.Attributes(key)
            ' An attribute that is present but empty counts as missing, so the default is
            ' returned.
            If Not xmlAttribute Is Nothing AndAlso Not String.IsNullOrEmpty(xmlAttribute.InnerText) Then
                result = xmlAttribute.InnerText
            Else
                result = defaultValue
            End If
        Else
            result = defaultValue
        End If
        Return result
    End Function

    Public Shared Function GetXMLNodeInnerText(ByVal node As XmlNode, ByVal key As String, Optional ByVal defaultValue As String = "") As String
        Dim value As Object = defaultValue
        ' Item(key) returns the first child element with that name. An empty child's text also
        ' falls back to the default.
        If Not node Is Nothing AndAlso Not node.Item(key) Is Nothing AndAlso Not String.IsNullOrEmpty(node.Item(key).InnerText) Then value = node.Item(key).InnerText
        Return value
    End Function

    Friend Shared Function ExtractResourceFile() As String
        Dim filePath As String = Path.Combine(Path.GetTempPath(), "")
        Dim resourceStream As Stream = GetResource("", Nothing)
        Dim attempt As Integer = 1
        ' Each failed save picks a new temp path and tries again. After the tenth failure, attempt
        ' becomes 11 and an empty string is returned.
        Do While True
            If Not SaveStreamToFile(filePath, resourceStream) Then
                filePath = Path.Combine(Path.GetTempPath(), String.Format("", Environment.TickCount))
                attempt += 1
                If attempt > 10 Then
                    Return String.Empty
                End If
            Else
                Return filePath
            End If
        Loop
    End Function

    Public Shared Function HtmlDecode(ByVal content As String) As String
        Return HttpUtility.HtmlDecode(content)
    End Function

    Public Shared Function SaveStreamToFile(ByVal filePath As String, ByVal stream As Stream) As Boolean
        If stream Is Nothing Then Return False
        Try
            ' File.Create overwrites an existing file. Copying starts at the stream's current
            ' position.
            Using fs As FileStream = File.Create(filePath)
                stream.CopyTo(fs)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 使给定大小的框在矩形中居中的左上角坐标
    ''' </summary>
    Public Shared Function GetCenterLocationInRectangle(ByVal size As Size, ByVal rect As Rectangle) As Point
        ' Uses integer division. For example, a 100x50 box in Rectangle(10, 20, 300, 200) gives
        ' (10 + 200\2, 20 + 150\2) = (110, 95).
        Return New Point(rect.X + (rect.Width - size.Width) \ 2, rect.Y + (rect.Height - size.Height) \ 2)
    End Function

End Class
