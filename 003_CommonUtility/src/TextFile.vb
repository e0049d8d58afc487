Imports System.IO
Imports System.Security.Cryptography

Public Module TextFile

    ''' <summary>
    ''' Returns Nothing when the user's file does not exist, and otherwise its decoded text. The
    ''' path is built exactly as in WriteTemp, so both methods must change together to keep finding
    ''' the same file.
    ''' </summary>
    Public Function ReadTemp(ByVal user As String) As String
        Dim text As String
        Dim path As String
        path = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        Dim file As FileInfo
        ' For user "op1" the file is <CommonApplicationData>\Simulator\USER\op1.binary; the user
        ' name goes into the path unchanged.
        file = New FileInfo(path + "\" + "Simulator\USER\" + user + ".binary")
        Dim blnNotExist As Boolean
        blnNotExist = Not file.Exists
        Dim strReader As StreamReader

        If blnNotExist = True Then
            Return Nothing
        Else
            Try
                ' WriteTemp keeps the password encrypted for the current Windows user.
                text = System.Text.Encoding.Unicode.GetString(ProtectedData.Unprotect(IO.File.ReadAllBytes(file.ToString), Nothing, DataProtectionScope.CurrentUser))
            Catch ex As CryptographicException
                ' A file written before that holds the password as plain text.
                strReader = New StreamReader(New FileStream(file.ToString, FileMode.Open))
                text = strReader.ReadToEnd
                strReader.Close()
            End Try
            ' Holds either the decrypted Unicode string or the whole file read as text by the
            ' Catch branch.
            Return text
        End If
    End Function

    ''' <summary>
    ''' Adds one timestamped line per call, creating the file when it is missing. It returns True
    ''' only when the line was written; any exception, such as a missing folder or a denied write,
    ''' is swallowed and gives False.
    ''' </summary>
    Public Function WriteLog(ByVal _LogFile As String, ByVal Msg As String) As Boolean
        Dim isSuccess As Boolean
        Dim streamWrite As StreamWriter = Nothing
        Dim logTime As DateTime

        isSuccess = False
        Try
            If File.Exists(_LogFile) Then
                streamWrite = File.AppendText(_LogFile)
            Else
                streamWrite = File.CreateText(_LogFile)
            End If
            logTime = DateTime.Now
            ' Produces lines such as "<DateTime.Now in the current culture's format>::Msg", so the
            ' timestamp format depends on the machine's culture settings.
            streamWrite.WriteLine("" + logTime.ToString + "::" + Msg)
            isSuccess = True
        Catch ex As Exception
        End Try
        ' The close sits outside the Try so the handle is released whether or not the write threw;
        ' closing also flushes the buffered line to disk.
        If streamWrite IsNot Nothing Then
            streamWrite.Close()
        End If
        Return isSuccess
    End Function

    ''' <summary>
    ''' Replaces the user's file contents with the encrypted password, encoded as Unicode to match
    ''' the decoding in ReadTemp.
    ''' </summary>
    Public Sub WriteTemp(ByVal user As String, ByVal password As String)
        Dim path As String
        Dim binaryFile As String
        path = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        binaryFile = path + "\" + "Simulator\USER\" + user + ".binary"
        Dim fs As FileStream
        Dim data As Byte()
        Dim fileMissing As Boolean
        fileMissing = Not File.Exists(binaryFile)
        If fileMissing = True Then
            ' FileMode.Truncate below only opens an existing file, so an empty one is created
            ' first and closed at once to free its handle.
            File.Create(binaryFile).Close()
        End If
        ' The folder is shared by all users, so the password is stored encrypted for the current
        ' Windows user (DPAPI) and no other account can read it.
        data = ProtectedData.Protect(System.Text.Encoding.Unicode.GetBytes(password), Nothing, DataProtectionScope.CurrentUser)
        ' Truncate empties the file before writing, so a shorter ciphertext leaves none of the
        ' earlier bytes behind.
        fs = New FileStream(binaryFile.ToString, FileMode.Truncate)
        fs.Write(data, 0, data.Length)
        fs.Close()
    End Sub

End Module
