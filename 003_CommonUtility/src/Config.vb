' Resolves the application's folders and settings files, creating each folder on first access, and
' routes INI reads and writes through Utils.INI. Most per-user paths are built from
' UserAppDataPath, which nests the company and product names from ProjectInfoManger.AppInfo under
' the roaming data folder. The shared constructor fixes the three INI file paths from
' UserAppDataPath before any shared member is used. The GetConfig and SetConfig overloads default
' to CommUtilitiesConfigFile, while the version helpers use CommUtilitiesLanguageConfigFile.
Imports System.IO
Imports Newtonsoft.Json
Imports System.Windows.Forms

Public Class Config

    Public Const SERVER_API_URL As String = "https://support.example/api/client"

    ''' <summary>
    ''' Runs once before the first shared member access; reading UserAppDataPath here also creates
    ''' the company/product folder as a side effect.
    ''' </summary>
    Shared Sub New()

        Config.AppConfigFile = Config.UserAppDataPath & "\Config.ini"
        Config.CommUtilitiesLanguageConfigFile = Config.UserAppDataPath & "\CommandUtilitiesLanguageConfig.ini"
        Config.CommUtilitiesConfigFile = Config.UserAppDataPath & "\CommandUtilitiesConfig.ini"
    End Sub

    Public Sub New()

    End Sub

    Public Shared Property AppConfigFile As String
    Public Shared Property CommUtilitiesLanguageConfigFile As String
    Public Shared Property CommUtilitiesConfigFile As String
    Public Shared ReadOnly Property AssemblyName As String
        Get
            Return "CommanderUtilities"
        End Get
    End Property

    Public Shared ReadOnly Property CommUtilitiesLogFile As String
        Get
            ' Reading UserAppLogDir creates the log folder, so the result is always a path inside
            ' an existing <UserAppDataPath>\log directory, ending in CommanderUtilities.log.
            Return Path.Combine(Config.UserAppLogDir, AssemblyName & ".log")
        End Get
    End Property

    Public Shared ReadOnly Property DefaultUserAgent As String
        Get
            Return "Mozilla/5.0 (Windows NT 6.2) AppleWebKit/536.3 (KHTML, like Gecko) Chrome/19.0.1061.1 Safari/536.3"
        End Get
    End Property

    Public Shared ReadOnly Property MyDocuments As String
        Get
            Dim mytemp As String
            Dim result As Boolean

            mytemp = Environment.GetFolderPath(Environment.SpecialFolder.Personal)

            result = Directory.Exists(mytemp)

            If result = False Then

                Directory.CreateDirectory(mytemp)

            End If

            Return mytemp

        End Get

    End Property

    ''' <summary>
    ''' On a 64-bit OS this returns the x86 Program Files folder, otherwise the native one.
    ''' </summary>
    Public Shared ReadOnly Property ProgramFilesDir As String
        Get

            Try
                Dim pf As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)

                If Utils.Is64BitOperatingSystem() = True Then
                    pf = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86)
                End If

                Return pf

            Catch ex As Exception

                ' Any failure falls back to the folder above the executable's own, so an app
                ' started from ...\App\bin yields ...\App.
                Return New DirectoryInfo(Application.StartupPath).Parent.FullName

            End Try

        End Get

    End Property

    Public Shared ReadOnly Property TempDir As String

        Get
            Dim mytemp As String
            Dim result As Boolean

            mytemp = Path.Combine(System.IO.Path.GetTempPath(), AssemblyName)

            result = Directory.Exists(mytemp)

            If result = False Then

                Directory.CreateDirectory(mytemp)

            End If

            ' Unlike the other folder properties, this result ends with a separator; GetTempDir
            ' still combines it correctly because Path.Combine accepts a trailing separator.
            Return mytemp & Path.DirectorySeparatorChar

        End Get

    End Property

    Public Shared ReadOnly Property UserAppDataDir As String
        Get

            Dim mytemp As String
            Dim result As Boolean

            ' Combining with an empty string returns UserAppDataPath unchanged, so this property
            ' and UserAppDataPath name the same folder.
            mytemp = Path.Combine(UserAppDataPath, "")

            result = Directory.Exists(mytemp)

            If result = False Then

                Directory.CreateDirectory(mytemp)

            End If

            Return mytemp

        End Get
    End Property

    Public Shared ReadOnly Property UserAppDataPath As String
        Get
            Dim mytemp, userpath As String
            Dim result, IsNullOrEmpty As Boolean

            ' Each read recomputes the path and re-checks the folder, so callers pay a file system
            ' check on every access.
            userpath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

            IsNullOrEmpty = String.IsNullOrEmpty(userpath)

            If IsNullOrEmpty = True Then

                ' Used only when the roaming data folder cannot be resolved.
                userpath = System.Environment.GetEnvironmentVariable("ProgramData")

            End If

            mytemp = Path.Combine(userpath, ProjectInfoManger.AppInfo.CompanyName)

            mytemp = Path.Combine(mytemp, ProjectInfoManger.AppInfo.ProductName)

            result = Directory.Exists(mytemp)

            If result = False Then

                Directory.CreateDirectory(mytemp)

            End If

            Return mytemp

        End Get
    End Property

    Public Shared ReadOnly Property UserAppLogDir As String
        Get
            Dim mytemp As String
            Dim result As Boolean

            mytemp = Path.Combine(UserAppDataPath, "log")

            result = Directory.Exists(mytemp)

            If result = False Then

                Directory.CreateDirectory(mytemp)

            End If

            Return mytemp
        End Get
    End Property

    Public Shared ReadOnly Property UserCommProgramDataPath As String
        Get

            ' Because AssemblyName is the same fixed text, this resolves to
            ' <CommonApplicationData>\CommanderUtilities\CommanderUtilities.
            Dim tempPath As String = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "CommanderUtilities"), AssemblyName)
            Dim result As Boolean = Directory.Exists(tempPath)

            If result = False Then

                Directory.CreateDirectory(tempPath)

            End If

            Return tempPath

        End Get
    End Property

    Public Shared ReadOnly Property UserLocalAppDataPath As String
        Get
            Dim mytemp, userpath As String
            Dim result As Boolean

            userpath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)

            mytemp = Path.Combine(userpath, ProjectInfoManger.AppInfo.CompanyName)

            mytemp = Path.Combine(mytemp, ProjectInfoManger.AppInfo.ProductName)

            result = Directory.Exists(mytemp)

            If result = False Then

                Directory.CreateDirectory(mytemp)

            End If
            Return mytemp
        End Get
    End Property

    Public Shared ReadOnly Property UserProgramDataPath As String
        Get
            Dim userProgramData, userpath, userAppName As String
            Dim pathresult As Boolean

            userpath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "CommanderUtilities")

            pathresult = Directory.Exists(userpath)  '检查是否存在

            If pathresult = False Then

                Directory.CreateDirectory(userpath)  '创建新目录

            End If

            ' Takes only the last segment of UserAppDataPath, which is the product name, so a
            ' product named Foo gives <CommonApplicationData>\CommanderUtilities\Foo.
            userAppName = Path.GetFileName(UserAppDataPath)

            userProgramData = Path.Combine(userpath, userAppName)

            pathresult = Directory.Exists(userProgramData)  '检查是否存在

            If pathresult = False Then

                Directory.CreateDirectory(userProgramData)  '创建新目录

            End If


            Return userProgramData

        End Get
    End Property

    Public Shared ReadOnly Property YouTubeApiKey As String

        Get
            Dim apikeys As String() = {"YOUR_YOUTUBE_API_KEY_1", "YOUR_YOUTUBE_API_KEY_2", "YOUR_YOUTUBE_API_KEY_3",
                                "YOUR_YOUTUBE_API_KEY_4", "YOUR_YOUTUBE_API_KEY_5", "YOUR_YOUTUBE_API_KEY_6"}

            ' A new Random is created per call; because it is time-seeded, calls in quick
            ' succession can return the same entry.
            Dim random As Random = New Random()

            ' The upper bound is exclusive, so the index ranges from 0 to Length - 1, which is 0
            ' to 5 here.
            Dim index As Integer = random.Next(0, apikeys.Length)

            Return apikeys(index)

        End Get

    End Property

    ''' <summary>
    ''' Passes section, key and value unchanged to Utils.INI.GetINI against the main settings file;
    ''' the overload below lets callers name another file.
    ''' </summary>
    Public Shared Function GetConfig(ByVal setion As String, key As String, value As String) As String
        Return Utils.INI.GetINI(setion, key, value, Config.CommUtilitiesConfigFile)
    End Function

    Public Shared Function GetConfig(ByVal setion As String, key As String, value As String, file As String) As String
        Return Utils.INI.GetINI(setion, key, value, file)
    End Function

    Friend Shared Function GetVersion() As String
        ' The version is kept in the language settings file, not the main one, so it must be read
        ' and written through these two helpers to stay consistent.
        Return Utils.INI.GetINI("Config", "Version", "", CommUtilitiesLanguageConfigFile)
    End Function

    Public Shared Function GetTempDir(ByVal subDir As String) As String

        Dim mytemp As String
        Dim result As Boolean

        ' TempDir creates the base folder first, so only the subDir level may still need creating
        ' here.
        mytemp = Path.Combine(TempDir(), subDir)

        result = Directory.Exists(mytemp)

        If result = False Then

            Directory.CreateDirectory(mytemp)

        End If

        Return mytemp
    End Function

    Public Shared Function GetUserAppDataDir(subDir As String) As String
        Dim mytemp As String
        Dim result As Boolean

        ' subDir may contain nested segments; CreateDirectory creates every missing level in one
        ' call.
        mytemp = Path.Combine(UserAppDataDir, subDir)

        result = Directory.Exists(mytemp)

        If result = False Then

            Directory.CreateDirectory(mytemp)

        End If

        Return mytemp
    End Function

    Public Shared Sub SetConfig(ByVal setion As String, key As String, value As String)
        ' Writes to the main settings file, the same file the three-argument GetConfig reads.
        Utils.INI.WriteINI(setion, key, value, Config.CommUtilitiesConfigFile)
    End Sub

    Public Shared Sub SetConfig(ByVal setion As String, key As String, value As String, file As String)
        Utils.INI.WriteINI(setion, key, value, file)
    End Sub

    Friend Shared Sub SetVersion(ByVal value As Object)
        ' The value is typed Object and is passed to WriteINI as is, writing to the same section
        ' and key that GetVersion reads.
        Utils.INI.WriteINI("Config", "Version", value, CommUtilitiesLanguageConfigFile)
    End Sub

End Class
