' Shared helpers on the Utils class, each standing alone with no state kept between calls. They
' cover regex group extraction, HTML tag stripping and file-name cleaning, registry writes, image
' resizing onto a filled canvas, background process launch, Recycle Bin deletion, Newtonsoft JSON
' serialization, file attributes and HMAC-SHA1 hex digests. Most of them catch and discard every
' exception, so a failed operation shows up only as Nothing, an empty string or an unchanged file
' or key.
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

Partial Public Class Utils

    ''' <summary>
    ''' Returns the groups of the first match only, or Nothing when there is no match or Regex
    ''' throws, for example on an invalid pattern.
    ''' </summary>
    Public Shared Function RegexGetGroups(content As String, regexp As String, Optional IgnoreCase As Boolean = True) As GroupCollection
        Try
            Dim mc As IEnumerator
            mc = Regex.Matches(content, regexp, If(IgnoreCase, RegexOptions.IgnoreCase, RegexOptions.None)).GetEnumerator()
            ' The Return inside the loop means at most one iteration runs, so While acts as an If
            ' on the first match.
            While mc.MoveNext()
                Return DirectCast(mc.Current, Match).Groups
            End While
        Catch e As Exception
        End Try
        Return Nothing
    End Function

    Public Shared Function RemoveHtmlTags(result As String) As String
        Dim tempStr As String = result
        Dim mc As IEnumerator
        ' The lazy pattern stops at the first closing bracket, so "<b>Hi</b>" yields the matches
        ' "<b>" and "</b>" and the result "Hi"; since "." skips newlines, a tag split across lines
        ' is left in place.
        mc = Regex.Matches(result, "<(.+?)>", RegexOptions.IgnoreCase).GetEnumerator()
        While mc.MoveNext()
            Dim m As Match = DirectCast(mc.Current, Match)
            ' Replace removes every occurrence of the matched text at once, so later duplicate
            ' matches find nothing left to replace.
            tempStr = tempStr.Replace(m.ToString(), "")
        End While
        Return tempStr
    End Function

    ''' <summary>
    ''' Null or empty input, or any exception while cleaning, gives "", so callers never get Nothing
    ''' back; for example "a/b:c" becomes "abc".
    ''' </summary>
    Public Shared Function RemoveInvalidChars(str As String) As String
        If Not String.IsNullOrEmpty(str) Then
            If str.Contains("/") Then
                str = str.Replace("/", "")
            End If
            If str.Contains("\") Then
                str = str.Replace("\", "")
            End If
            Try
                Dim invalids As Char() = Path.GetInvalidFileNameChars()
                Dim i As Integer
                While i < invalids.Length
                    Dim s As Char = invalids(i)
                    str = str.Replace(s.ToString(), "")
                    i += 1
                End While
                Return str
            Catch e As Exception
            End Try
        End If
        Return ""
    End Function

    Public Shared Sub ResetInternetExplorerProxySettings()
        Try
            ' OpenSubKey returns Nothing when the key is absent, and the resulting
            ' NullReferenceException is swallowed below.
            Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings", True)
            ' Passing an Integer stores a REG_DWORD, turning the proxy off; clearing ProxyServer
            ' drops the saved address.
            reg.SetValue("ProxyEnable", 0)
            reg.SetValue("ProxyServer", "")
        Catch e As Exception
        End Try
    End Sub

    Public Shared Function ResizeImage(fullsizeImage As Image, keepAspect As Boolean, width As Integer, height As Integer, fillColor As Color) As Bitmap
        Dim newImage As Bitmap
        newImage = New Bitmap(width, height)
        Try
            newImage.SetResolution(fullsizeImage.HorizontalResolution, fullsizeImage.VerticalResolution)
            Dim saveRectF As New Rectangle(0, 0, width, height)
            Dim cropRectF As New Rectangle(0, 0, fullsizeImage.Width, fullsizeImage.Height)
            If keepAspect Then

                ' original width/height 
                Dim origWidth As Integer = fullsizeImage.Width
                Dim origHeight As Integer = fullsizeImage.Height
                Dim xLoc As Integer = 0
                Dim yLoc As Integer = 0

                ' amount to multiply (end result) to maintain aspect ratio 
                Dim sngRatio As Single = 0
                Dim tmpWidth As Single = CSng((width / origWidth))
                Dim tmpHeight As Single = CSng((height / origHeight))
                ' The smaller scale factor wins so the whole image fits; for a 200x100 source into
                ' 100x100, the factors are 0.5 and 1, so the ratio is 0.5, yLoc = (100-50)/2 = 25,
                ' and the image lands at (0,25,100,50) with fillColor bands above and below.
                If tmpHeight >= tmpWidth Then
                    ' adjust height to be proportional to width 
                    sngRatio = tmpWidth
                    yLoc = CInt(Math.Round((height - origHeight * sngRatio) / 2))
                Else
                    ' adjust width to be proportional to height 
                    sngRatio = tmpHeight
                    xLoc = CInt(Math.Round((width - origWidth * sngRatio) / 2))
                End If

                saveRectF = New Rectangle(xLoc, yLoc, CInt(Math.Round(origWidth * sngRatio)), CInt(Math.Round(origHeight * sngRatio)))
                cropRectF = New Rectangle(0, 0, origWidth, origHeight)

            End If
            Using g As Graphics = Graphics.FromImage(newImage)
                g.Clear(fillColor)
                ' SourceCopy makes drawn pixels, alpha included, replace the fill instead of
                ' blending with it.
                g.CompositingMode = CompositingMode.SourceCopy
                g.CompositingQuality = CompositingQuality.HighQuality
                g.InterpolationMode = InterpolationMode.HighQualityBicubic
                g.SmoothingMode = SmoothingMode.HighQuality
                g.PixelOffsetMode = PixelOffsetMode.HighQuality
                g.DrawImage(fullsizeImage, saveRectF, cropRectF, GraphicsUnit.Pixel)
            End Using
        Catch e As Exception
        End Try
        ' The canvas is returned even if drawing threw, so a failure yields a fill-coloured or
        ' blank bitmap rather than Nothing.
        Return newImage
    End Function

    ''' <summary>
    ''' Returns Nothing when fileName does not exist; otherwise returns at once with the same
    ''' Process instance the worker received, while w.DoWork runs on a thread-pool thread and may
    ''' not have started it yet.
    ''' </summary>
    Public Shared Function RunProcessAsync(fileName As String, args As String, outputDataReceivedHandler As DataReceivedEventHandler, errorDataReceivedHandler As DataReceivedEventHandler, processExitedHandler As ProcessExitedEventHandler) As Process
        Dim internalP As Process
        Dim d As Document = New Document()
        d.FileName = fileName
        d.Args = args
        d.OutputDataReceivedHandler = outputDataReceivedHandler
        d.ErrorDataReceivedHandler = errorDataReceivedHandler
        d.ProcessExitedHandler = processExitedHandler
        d.OutputData = Nothing
        d.ErrorData = Nothing
        If File.Exists(d.FileName) Then
            Dim w As ProcessWorker = New ProcessWorker()
            w.Data = d
            w.WorkerProcess = New Process()
            Dim bw As BackgroundWorker = New BackgroundWorker()
            AddHandler bw.DoWork, New DoWorkEventHandler(AddressOf w.DoWork)
            bw.RunWorkerAsync()
            internalP = w.WorkerProcess
        Else
            internalP = Nothing
        End If
        Return internalP
    End Function

    Public Shared Function ScheduledTimerWithInterval(interval As Integer, repeats As Boolean, callback As Func(Of Long, Boolean)) As Object
        Return Nothing
    End Function

    Public Shared Sub SendDirToRecycleBin(dir As String)
        Try
            If Directory.Exists(dir) Then
                ' OnlyErrorDialogs lets the shell show UI only when the delete fails; a missing
                ' path is skipped silently.
                Microsoft.VisualBasic.FileIO.FileSystem.DeleteDirectory(dir, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
            End If
        Catch e As Exception
        End Try
    End Sub

    Public Shared Sub SendFileToRecycleBin([file] As String)
        Try
            If System.IO.File.Exists([file]) Then
                Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile([file], Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
            End If
        Catch e As Exception
        End Try
    End Sub

    Public Shared Function SerializeDictionaryToJsonString(dict As Dictionary(Of Object, Object)) As String
        Return Newtonsoft.Json.JsonConvert.SerializeObject(dict)
    End Function

    Public Shared Function SerializeNameValueCollectionToJsonString(nvc As NameValueCollection) As String
        ' Converts the collection with NameValueCollectionToDictionary, passing True, and
        ' serializes the result through the dictionary overload.
        Return SerializeDictionaryToJsonString(NameValueCollectionToDictionary(nvc, True))
    End Function

    Public Shared Function SerializeObjectToJsonString(obj As Object) As String
        Return Newtonsoft.Json.JsonConvert.SerializeObject(obj)
    End Function

    Public Shared Sub SetFileAttributes(fileName As String, fileAttributes As FileAttributes)
        Try
            ' Attributes are written only when they differ, and the whole set is replaced rather
            ' than combined with the existing flags.
            If File.Exists(fileName) AndAlso File.GetAttributes(fileName) <> fileAttributes Then
                File.SetAttributes(fileName, fileAttributes)
            End If
        Catch e As Exception
        End Try
    End Sub

    Public Shared Sub SetRegistryValue(registryKey As RegistryKey, keyName As String, value As Object)
        Try
            ' A null key or an empty name skips the write, and a write error is swallowed.
            If registryKey IsNot Nothing AndAlso Not String.IsNullOrEmpty(keyName) Then
                registryKey.SetValue(keyName, value)
            End If
        Catch e As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Computes an HMAC-SHA1 keyed by the UTF-8 bytes of Password over the UTF-8 bytes of
    ''' ClearString, not a plain SHA-1 digest.
    ''' </summary>
    Public Shared Function SHA1(Password As String, ClearString As String) As String
        Dim HMAC As HMACSHA1 = New HMACSHA1()
        HMAC.Key = System.Text.Encoding.UTF8.GetBytes(Password)
        Dim Stream As Byte() = System.Text.Encoding.UTF8.GetBytes(ClearString)
        Dim EncryptStream As Byte() = HMAC.ComputeHash(Stream)
        Dim sb As StringBuilder = New StringBuilder()
        Dim j As Integer
        While j < EncryptStream.Length
            Dim b As Byte = EncryptStream(j)
            ' "X2" gives two uppercase hex digits per byte, so the 20-byte digest becomes a
            ' 40-character string.
            sb.Append(b.ToString("X2"))
            j += 1
        End While
        Return sb.ToString()
    End Function
End Class
