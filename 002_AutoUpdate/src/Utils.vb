' Shared helpers for an updater. Command-line arguments of the form key=value are parsed into
' UpdateInfo fields, and remote download sizes are read from HTTP headers. Byte counts are
' formatted for display, and files and strings are hashed with MD5. GetUID builds a machine
' identifier from the system drive's volume serial number, passing it through the MD5 helper
' further down. Many helpers swallow exceptions and return an empty string, zero, Nothing or a
' fixed value, so callers must check results rather than catch errors.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml

Public Class Utils
    ''' <summary>
    ''' Returns True whenever argv has at least one element, even if no argument matched a known
    ''' key. Only elements containing exactly one "=" are used: "a=b" is handled, while "a=b=c" and
    ''' "flag" are skipped.
    ''' </summary>
    Public Shared Function ProcessCMD(argv As String()) As Boolean
        Dim retVal = False
        If argv IsNot Nothing AndAlso argv.Length > 0 Then
            Dim tempargv = argv
            Dim cmd As String
            Dim idx = 0
            While idx < tempargv.Length
                cmd = tempargv(idx)

                Dim tempArr = cmd.Split("=")
                If tempArr IsNot Nothing AndAlso tempArr.Length = 2 Then

                    Dim key = tempArr(0)
                    Dim value = tempArr(1)

                    ' Both sides are trimmed, so " Version = 1.2 " arrives as key "Version" and
                    ' value "1.2".
                    ProcessCMDKey(key.Trim(), value.Trim())

                End If

                idx += 1
            End While

            retVal = True
        End If
        Return retVal
    End Function

    ' 解析 cmd 参数, 加入新的参数在这里添加
    Private Shared Sub ProcessCMDKey(key As String, value As String)
        ' Keys not listed here are silently ignored. Convert.ToBoolean accepts only "True" or
        ' "False" (any letter case) and otherwise throws FormatException, which propagates out of
        ' ProcessCMD because nothing here catches it.
        Select Case key
            Case DecryptString(3754)
                UpdateInfo.DownloadURL = value
            Case DecryptString(3780)
                UpdateInfo.DownloadVersion = value
            Case DecryptString(3814)
                UpdateInfo.ExecutablePath = value
            Case DecryptString(3846)
                UpdateInfo.ProductIdentify = value
            Case DecryptString(3880)
                UpdateInfo.ProductName = value
            Case DecryptString(3906)
                UpdateInfo.Version = value
            Case DecryptString(3924)
                UpdateInfo.FullUpdate = Convert.ToBoolean(value)
            Case DecryptString(3948)
                UpdateInfo.InstallType = value
            Case DecryptString(3974)
                UpdateInfo.IsSelectUpdate = Convert.ToBoolean(value)
            Case DecryptString(4006)
                UpdateInfo.Zip7Path = value
            Case DecryptString(4026)
                UpdateInfo.UInstall = Convert.ToBoolean(value)
            Case DecryptString(4046)
                UpdateInfo.LastUpdateTime = value
            Case DecryptString(4078)
                UpdateInfo.Changelog = value
        End Select
    End Sub

    Private Shared Function DecryptString(id As Integer) As String
        ' Each key string is looked up by its integer id in Resources2.ResourceStrings.
        Return Resources2.ResourceStrings.GetString(id)
    End Function

    Public Shared Sub DeleteFile(fileName As String)
        ' A missing file is a no-op, and errors such as access denied are swallowed.
        Try
            If File.Exists(fileName) Then

                File.Delete(fileName)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Function GetDownloadSize(URL As String) As Long

        Try
            ' A HEAD request returns headers without the body. On any exception the function ends
            ' without a Return, so the caller gets Long's default of 0.
            Dim request As WebRequest = WebRequest.Create(URL)
            request.Method = "HEAD"
            Using response As WebResponse = request.GetResponse()
                Return response.ContentLength
            End Using
        Catch ex As Exception

        End Try
    End Function

    Public Shared Function GetFileSize(url As String) As Long
        Try
            ' Reads Content-Length from the headers of a GET response. If the header is absent
            ' (ToString on Nothing throws) or does not parse, the catch falls back to a HEAD
            ' request through GetDownloadSize.
            Using client = New WebClient()
                Using stream = client.OpenRead(url)
                    Return Long.Parse(client.ResponseHeaders("Content-Length").ToString())
                End Using

            End Using
        Catch ex As Exception
            Return GetDownloadSize(url)
        End Try
    End Function

    Public Shared Function FormatSizeFromByte(size As Double, Optional decimals As Integer = 2) As String

        Try
            Dim sizes As String() = New String() {"Bytes", "KB", "MB", "GB", "TB", "PB", "EB", "ZB", "YB"}
            Dim dblBytes As Double = size
            Dim i As Double = 0

            ' Divides by 1024 until the value drops below 1024. For example, 1536 takes one
            ' division to give 1.5 with i = 1, producing "1.5 KB".
            While dblBytes >= 1024 And i < sizes.Length

                dblBytes /= 1024

                i = i + 1
            End While

            Dim num = Math.Round(dblBytes, decimals)
            ' Double.ToString uses the current culture, so the decimal separator may be a comma.
            Return num.ToString() & " " & sizes(CInt(Math.Round(i)))
        Catch ex As Exception

        End Try
        Return String.Empty
    End Function

    Public Shared Function GetHttpAcceptLanguage() As String

        Dim primaryLang = "en"
        Dim subLang = "en"

        Try
            primaryLang = Threading.Thread.CurrentThread.CurrentCulture.Name
            subLang = CultureInfo.InstalledUICulture.Name
        Catch ex As Exception

        End Try

        ' Yields "current culture;installed UI culture", such as "de-DE;en-US". Both parts stay
        ' "en" if reading either culture throws.
        Return String.Format("{0};{1}", primaryLang, subLang)
    End Function

    Public Shared Function GetMD5HashFromFile(fileName As String) As String
        Try
            Dim hash As Byte()
            Dim fs As New FileStream(fileName, FileMode.Open)
            ' The hash becomes 32 lowercase hex characters because "x2" pads each byte to two
            ' digits. Any failure to open or read the file yields an empty string.
            hash = New MD5CryptoServiceProvider().ComputeHash(fs)
            fs.Close()


            Dim text As New StringBuilder()

            Dim maxi As Integer = hash.Length - 1

            For i As Integer = 0 To maxi
                text.Append(hash(i).ToString("x2"))
            Next

            Return text.ToString()
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function

    Public Shared Function GetResource(fileName As String) As Stream

        Try
            ' Manifest resources are addressed as "AutoUpdate.<fileName>".
            ' GetManifestResourceStream returns Nothing when no resource has that name.
            Dim resourcePath = String.Format("{0}.{1}", "AutoUpdate", fileName)

            Return Assembly.GetExecutingAssembly().GetManifestResourceStream(resourcePath)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Shared Function GetUID() As String

        Dim result As String

        Dim id = 0L

        Dim intMaximumComponentLength As Integer = 0, intFileSystemFlags As Integer = 0

        Try
            Dim volumeName = New String(ControlChars.NullChar, 255)

            Dim fileSystemName = New String(ControlChars.NullChar, 255)

            ' Takes the root of the drive that holds the system folder, for example "C:\".
            Dim letter As String = Directory.GetDirectoryRoot(Environment.GetFolderPath(Environment.SpecialFolder.System))

            WinApi.GetVolumeInformation(letter, volumeName, 256, id, intMaximumComponentLength, intFileSystemFlags, fileSystemName, 256)

            ' The first call's serial is kept as decimal text. The second call below reads it
            ' again into an Integer for hex conversion.
            Dim strVolumeSerialNumber = CStr(id)

            Dim volumeNameBuilder = New StringBuilder(1024)

            Dim fileSystemNameBuilder = New StringBuilder(1024)

            Dim capacity = volumeNameBuilder.Capacity

            Dim lengthAndFlags As Integer = 0

            Dim volumeSerial As Integer = 0

            WinApi.GetVolumeInformation(letter, volumeNameBuilder, capacity, volumeSerial, lengthAndFlags, lengthAndFlags, fileSystemNameBuilder, capacity)

            Dim serialHex = Convert.ToString(volumeSerial, 16)

            Dim serialCodes = ""

            For p = 0 To serialHex.Length - 1

                ' Each hex digit is replaced by its character code, so "a1" becomes "9749".
                serialCodes = serialCodes & CStr(Asc(serialHex.Substring(p, 1)))
            Next

            Dim serialHash = MD5(strVolumeSerialNumber & serialCodes, 32)

            Dim hashCodes = ""

            For p = 0 To serialHash.Length - 1

                ' Every hash character is a hex digit whose code has two decimal digits (48–57 or
                ' 97–102). The MD5 helper returns at least 16 characters, so this string has at
                ' least 32 digits and the 20-digit Substring below succeeds.
                hashCodes = hashCodes & CStr(Asc(serialHash.Substring(p, 1)))
            Next

            Dim tp As String

            tp = hashCodes.Substring(0, 20)

            Dim isEmpty As Boolean = String.IsNullOrEmpty(tp)

            If isEmpty = True Then

                tp = "unknow"

            End If


            result = tp
        Catch ex As Exception
            ' Any exception produces this same fixed identifier on every machine.
            result = "8392A764181BBF155BFA5AB16F307D12"
        End Try
        Return result
    End Function

    Public Shared Function GetXmlValue(xmlnode As XmlNode, key As String) As String

        ' xmlnode(key) selects the first child element with that name. Its text is returned, or an
        ' empty string when the node, the key or the child is missing.
        Return If(xmlnode Is Nothing OrElse String.IsNullOrEmpty(key) OrElse xmlnode(key) Is Nothing, String.Empty, xmlnode(key).InnerText)

    End Function

    Public Class Base64
        Public Shared Function Decoder(content As String) As String
            Try
                ' A null content throws here and is caught, so Decoder returns an empty string for
                ' null, blank or invalid Base64 input.
                content = content.Trim()

                Dim isDecoderOK As Boolean = Not String.IsNullOrEmpty(content)

                If isDecoderOK = True Then

                    Dim bytes As Byte() = Convert.FromBase64String(content)

                    Return Encoding.UTF8.GetString(bytes)
                End If
            Catch ex As Exception
            End Try
            Return String.Empty
        End Function
        ' 编码, 结果总是返回BASE64字符串

        Public Shared Function Encoder(content As String) As String

            ' Unlike Decoder, there is no Try here, so a null content throws to the caller.
            ' Surrounding whitespace is removed before encoding.
            content = content.Trim()

            Return If(String.IsNullOrEmpty(content), String.Empty, Trim(Convert.ToBase64String(Encoding.UTF8.GetBytes(content))))
        End Function
    End Class

    Public Shared Function MD5(strSource As String, Optional Code As Short = 32) As String
        Dim md5Return As String
        ' ASCIIEncoding turns every non-ASCII character into "?", so different non-ASCII strings
        ' can hash alike.
        Dim strByte = New System.Text.ASCIIEncoding().GetBytes(strSource)
        Dim byteArr As Byte() = CType(System.Security.Cryptography.CryptoConfig.CreateFromName("MD5"), HashAlgorithm).ComputeHash(strByte)
        md5Return = String.Empty
        For i As Integer = 0 To 15
            ' Hex() drops leading zeros, so byte 0x0A becomes "a" rather than "0a". The result is
            ' 16 to 32 characters long and can differ from the fixed-width output of
            ' GetMD5FileName.
            md5Return &= Hex(byteArr(i)).ToLower()
        Next
        Return md5Return
    End Function

    Public Shared Function GetMD5FileName(input As String) As String
        Dim md5Hasher As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
        Dim inputBytes As Byte() = md5Hasher.ComputeHash(Encoding.ASCII.GetBytes(input))


        Dim text As New StringBuilder()

        Dim maxi As Integer = inputBytes.Length - 1

        For i As Integer = 0 To maxi
            ' Same ASCII-based MD5 as above, but "x2" keeps every byte at two digits, so the
            ' result is always 32 characters.
            text.Append(inputBytes(i).ToString("x2"))
        Next

        Return text.ToString()
    End Function

End Class
