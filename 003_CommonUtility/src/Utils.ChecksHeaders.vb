' Shared helpers on Utils cover array membership and merging, certificate-store lookup,
' design-time detection, folder write probing, reading proxy settings from the registry, e-mail
' shape checks, killing processes, 16-bit packing, MD5 hex digests, file moves, conversions among
' NameValueCollection, JSON and dictionaries, and flattening HTTP headers. Each method stands
' alone, with no shared state and no required call order. Several helpers swallow exceptions and
' report failure as False, Nothing or an empty result, so callers must check the return value.
Imports Microsoft.Win32
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Management
Imports System.Net
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Windows.Forms
Imports Newtonsoft.Json

Partial Public Class Utils

    ''' <summary>
    ''' Returns False when obj or array is Nothing. Otherwise it scans until the first match,
    ''' counting a hit if either the late-bound = comparison or Object.Equals succeeds. The Finally
    ''' block disposes the enumerator when it supports IDisposable.
    ''' </summary>
    Public Shared Function InArray(obj As Object, array As Array) As Boolean
        Dim rv = False
        If (obj IsNot Nothing AndAlso array IsNot Nothing) Then
            Dim etr As IEnumerator = Nothing
            Try
                etr = CType(array, IEnumerable).GetEnumerator()
                While (etr.MoveNext)
                    Dim item = etr.Current
                    If item = obj OrElse Object.Equals(item, obj) Then
                        rv = True
                        Exit While
                    End If
                End While
            Finally
                If TypeOf etr Is IDisposable Then TryCast(etr, IDisposable).Dispose()
            End Try
        End If
        Return rv
    End Function
    Public Shared Function Is64BitOperatingSystem() As Boolean
        Return Environment.Is64BitOperatingSystem
    End Function
    ''' <summary>
    ''' When the caller passes no store, one is opened read-write in CurrentUser and handed back
    ''' through the ByRef parameter, so the caller owns it and must close it. A match needs the
    ''' subject to start with the given text: "CN=Foo, O=Bar" matches "CN=Foo" but not "O=Bar".
    ''' </summary>
    Public Shared Function IsCertificateInstalled(storeName As StoreName, certificateSubjectName As String, Optional ByRef store As X509Store = Nothing) As Boolean
        Dim rv = False
        If store Is Nothing Then
            store = New X509Store(storeName, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadWrite)
        End If
        Dim enu As X509Certificate2Enumerator = store.Certificates.GetEnumerator()
        While enu.MoveNext()
            If enu.Current.Subject.IndexOf(certificateSubjectName) = 0 Then
                rv = True
                Exit While
            End If
        End While
        Return rv
    End Function
    Public Shared Function IsDesignMode()
        Dim rv As Boolean = False
        Try
            ' Reports True only while a designer hosts the component. Any exception leaves the
            ' default False.
            rv = LicenseManager.UsageMode = LicenseUsageMode.Designtime
        Catch ex As Exception


        End Try
        Return rv
    End Function
    Public Shared Function IsForderWritable(folder As String) As Boolean
        Dim rv As Boolean = False
        Try
            ' The folder text is joined directly to "_temp.txt", so it needs a trailing separator:
            ' "C:\data\" probes "C:\data\_temp.txt", but "C:\data" probes "C:\data_temp.txt" in
            ' the parent folder.
            Dim path As String = folder + "_temp.txt"
            Dim sw As StreamWriter = File.CreateText(path)
            sw.Close()
            File.Delete(path)
            ' Reached only if both the create and the delete succeed. Any exception leaves False.
            rv = True
        Catch ex As Exception

        End Try

        Return rv

    End Function
    Public Shared Function IsInternetExplorerProxyEnabled() As Boolean
        Dim isEnabled As Boolean
        Dim register As Microsoft.Win32.RegistryKey

        ' Reads the 32-bit registry view of HKCU Internet Settings, opened writable even though
        ' the code only reads from it.
        register = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32).OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings", True)
        Dim proxyServer As String = register.GetValue("ProxyServer")
        ' A missing ProxyEnable value converts from Nothing to 0, which counts as disabled.
        Dim proxyEnable As Double = register.GetValue("ProxyEnable")

        isEnabled = Not proxyServer Is Nothing AndAlso proxyServer <> "" AndAlso proxyEnable = 1
        Return isEnabled
    End Function
    Public Shared Function IsValidEmail(ByVal Value As String, Optional ByVal MaxLength As Integer = 255) As Boolean
        Dim rv As Boolean
        ' The length limit is tested before trimming, so surrounding spaces count toward
        ' MaxLength.
        If Value IsNot Nothing AndAlso Value.Length() > 0 AndAlso Value.Length() <= MaxLength Then
            Dim pos As Integer
            Dim dot As Integer
            Value = Value.Trim
            rv = True
            '<check for presence and placement of @ symbol>----------------
            If rv Then
                pos = Value.IndexOf("@"c)
                ' Rejects a missing '@' (-1) or a leading '@' (0), and also an '@' exactly three
                ' characters from the end: "ab@cd" has pos 2 = 5-3 and fails.
                rv = Not (pos <= 0 Or pos = (Value.Length - 3))
            End If
            If rv Then
                ' A second '@' anywhere after the first makes the address invalid.
                rv = Value.IndexOf("@"c, pos + 1) = -1
            End If
            '</check for presence and placement of @ symbol>----------------
            '<check for presence and placement of . symbol>---------------
            If rv Then
                dot = Value.LastIndexOf(".")
                rv = (dot >= pos + 2)
            End If
            '</check for presence and placement of . symbol>---------------        
        Else
            rv = False
        End If
        Return rv
    End Function
    Public Shared Sub KillProcess(ByVal process_id As Integer)
        '----- Use Process ID of the desired process
        '----- and close this process by calling Kill
        Try
            Dim validId As Boolean
            ' Ids of zero or below are ignored. Failures such as an exited process or denied
            ' access are silently swallowed.
            validId = process_id > 0
            If validId Then
                Process.GetProcessById(process_id).Kill()
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Shared Sub KillProcess(ByVal process As Process)
        Try
            Dim validId As Boolean
            validId = process IsNot Nothing
            If validId Then
                process.Kill()
            End If
        Catch ex As Exception

        End Try
    End Sub


    Public Shared Function MakeLong(ByVal a As Integer, ByVal b As Integer) As Integer
        ' Puts b in the high 16 bits and the low 16 bits of a below it. For example, a=&H1234 and
        ' b=&H5 give &H51234.
        Return (b << 16) Or (a And &HFFFF)
    End Function


    Public Shared Function MD5(ByVal strSource As String, Optional ByVal Code As Short = 32) As String
        Dim rv As String
        Using md5Hasher As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create
            Dim originalByte As Byte()
            Dim encryptedByte As Byte()
            Dim MD5Str As String
            ' Encoding.Default is the system code page, so the same text can hash differently on
            ' machines with different code pages.
            originalByte = UnicodeEncoding.Default.GetBytes(strSource)
            encryptedByte = md5Hasher.ComputeHash(originalByte)
            ' BitConverter gives "0A-1B-..." in uppercase. Removing the dashes leaves 32 uppercase
            ' hex characters.
            MD5Str = BitConverter.ToString(encryptedByte)
            MD5Str = MD5Str.Replace("-", "")
            rv = MD5Str
        End Using
        Return rv
    End Function
    Public Shared Function MergerArray(ByVal First() As String, ByVal Second() As String) As String()
        Dim rv() As String
        ' The result holds all of First followed by all of Second. Passing Nothing for either
        ' array throws.
        ReDim rv(First.Length + Second.Length - 1)
        First.CopyTo(rv, 0)
        Second.CopyTo(rv, First.Length)
        Return rv
    End Function
    Public Shared Function MoveFile(ByVal source As String, ByVal dest As String) As Boolean
        Dim rv As Boolean
        ' The destination is deleted first, outside the Try, so any failure here propagates to the
        ' caller. Move would fail if the target file still existed.
        File.Delete(dest)
        Try
            File.Move(source, dest)
            rv = True
        Catch exp As Exception
            Try
                ' The fallback copy leaves the source file in place, yet it still reports True.
                File.Copy(source, dest)
                rv = True
            Catch ex As Exception
                rv = False
            End Try
        End Try
        Return rv
    End Function
    Public Shared Function NameValueCollectionToDictionary(ByVal nvc As NameValueCollection, Optional ByVal handleMultipleValuesPerKey As Boolean = True) As Dictionary(Of Object, Object)
        Dim etr As IEnumerator = Nothing
        Dim rv As New Dictionary(Of Object, Object)
        Try
            If nvc IsNot Nothing AndAlso nvc.Count > 0 Then

                etr = nvc.Keys.GetEnumerator
                While etr.MoveNext
                    Dim key As String = etr.Current
                    ' Entries added without a name have a Nothing key and are skipped.
                    If key Is Nothing Then Continue While
                    If Not handleMultipleValuesPerKey Then
                        ' Without multi-value handling, the indexer joins repeated values with
                        ' commas: a=1 and a=2 give "1,2".
                        rv.Add(key, nvc(key))
                        Continue While
                    Else
                        Dim values() As String = nvc.GetValues(key)
                        ' A single value is stored as a String, while several values are stored as
                        ' a String array, such as {"1","2"}. Callers must therefore handle both
                        ' types.
                        If values.Length <> 1 Then rv.Add(key, values) Else rv.Add(key, values(0))
                    End If

                End While
            End If
        Catch ex As Exception
        Finally
            If TypeOf etr Is IDisposable Then DirectCast(etr, IDisposable).Dispose()
        End Try
        Return rv
    End Function
    Public Shared Sub OpenFile(file As String)
        If Not String.IsNullOrEmpty(file) Then
            Try
                ' Process.Start opens documents and URLs through their shell association. Failures
                ' are ignored.
                Process.Start(file)
            Catch ex As Exception

            End Try
        End If
    End Sub
    Public Shared Function ParaseDictionaryFromJson(json As String) As Dictionary(Of Object, Object)
        Dim rv As Dictionary(Of Object, Object)
        Try
            ' Nested JSON objects and arrays arrive as Json.NET token objects, not dictionaries.
            ' Invalid JSON returns Nothing.
            rv = CType(JsonConvert.DeserializeObject(json, GetType(Dictionary(Of Object, Object))), Dictionary(Of Object, Object))
        Catch ex As Exception
            rv = Nothing
        End Try
        Return rv
    End Function
    Public Shared Function ParaseJsonFromDictionary(dict As Dictionary(Of Object, Object)) As String
        Return SerializeDictionaryToJsonString(dict)
    End Function
    Public Shared Function ParaseJsonFromNameValueCollection(nvc As NameValueCollection) As String
        Return SerializeNameValueCollectionToJsonString(nvc)
    End Function
    Public Shared Function ParseHttpRequestHeaders(request As WebRequest) As Dictionary(Of String, Object)
        Dim rv As New Dictionary(Of String, Object)
        If request IsNot Nothing AndAlso request.Headers IsNot Nothing Then
            Dim etr As IEnumerator = request.Headers.GetEnumerator
            Dim index As Short = 0
            Do While etr.MoveNext
                ' The enumerator only counts the headers. Each name is read by position, and only
                ' the first value of a multi-valued header is kept.
                Dim key As String = request.Headers.GetKey(index)
                Dim values() As String = request.Headers.GetValues(key)
                If values IsNot Nothing AndAlso values.Length > 0 Then rv.Add(key, values(0))
                index = index + 1S
            Loop
            ' The request URI and timeout are added after the headers under fixed names.
            rv.Add("RequestUri", request.RequestUri)
            rv.Add("Timeout", request.Timeout)
        End If

        Return rv
    End Function
    Public Shared Function ParseHttpResponseHeaders(response As WebResponse) As Dictionary(Of String, Object)
        Dim rv As New Dictionary(Of String, Object)
        If response IsNot Nothing AndAlso response.Headers IsNot Nothing Then
            Dim etr As IEnumerator = response.Headers.GetEnumerator
            Dim index As Short = 0
            Do While etr.MoveNext
                Dim key As String = response.Headers.GetKey(index)
                Dim values() As String = response.Headers.GetValues(key)
                If values IsNot Nothing AndAlso values.Length > 0 Then rv.Add(key, values(0))
                index = index + 1S
            Loop
            ' The response URI is added only when present, but IsFromCache is always included.
            If response.ResponseUri IsNot Nothing Then rv.Add("ResponseUri", response.ResponseUri)
            rv.Add("IsFromCache", response.IsFromCache)
        End If
        Return rv
    End Function


End Class
