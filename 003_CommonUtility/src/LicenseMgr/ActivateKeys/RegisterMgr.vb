Imports System.IO
Imports System.Text
Imports log4net

Namespace LicenseMgr.ActivateKeys

    ''' <summary>
    ''' Manages the product's license key. It derives a two-character product code from the product
    ''' name, verifies entered keys through ActivateKey, and stores the encrypted key in an INI
    ''' file, the registry, or both, as LicenseSaveLocation selects. The module constructor sets the
    ''' key names and the product code on first use of the module. GetKeyCode reads and decrypts the
    ''' stored key, and LocalRegisterProduct saves a valid key and marks the app registered through
    ''' ActiveSoftware. RegCodeText and curKeyState are shared by these calls, and
    ''' WebRegisterProduct only checks a key's version and date limits.
    ''' </summary>
    Public Module RegisterMgr
        Private logger As ILog
        Public RegCodeText As String
        Private curKeyState As enumLicenseState
        Public KeyName_License As String
        Public KeyName_Regname As String
        Public KeyName_License_State As String

        ''' <summary>
        ''' This pair is passed to VerifyKey by CheckRegKey and is set only by SecretKey, so its
        ''' value depends on the product name at module initialization.
        ''' </summary>
        Private m_bID As Char
        Private m_bITC As Char

        ''' <summary>
        ''' Compares the lowercased product name, with whitespace removed, against each enum name in
        ''' lowercase. The AVCHDConverter and MTSConverter branches also pass the name through
        ''' RemoveWhitetext with a punctuation list. A name that matches no branch gets "U"/"N",
        ''' which shares its first character with VideoConverterUltimate's "U"/"C".
        ''' </summary>
        Public Sub SecretKey()
            If StringHelper.RemoveWhitetext(StringHelper.RemoveWhitespace(ProjectInfoManger.AppInfo.ProductName.ToLower()), "\,|()[].- ") = ProjectInfoManger.Products.AppNameEnum.AVCHDConverter.ToString().ToLower() Then
                m_bID = "A"c : m_bITC = "C"c
            ElseIf StringHelper.RemoveWhitespace(ProjectInfoManger.AppInfo.ProductName.ToLower()) = ProjectInfoManger.Products.AppNameEnum.TotalVideoConverter.ToString().ToLower() Then
                m_bID = "T"c : m_bITC = "C"c
            ElseIf StringHelper.RemoveWhitespace(ProjectInfoManger.AppInfo.ProductName.ToLower()) = ProjectInfoManger.Products.AppNameEnum.VideoConverterUltimate.ToString().ToLower() Then
                m_bID = "U"c : m_bITC = "C"c
            ElseIf StringHelper.RemoveWhitespace(ProjectInfoManger.AppInfo.ProductName.ToLower()) = ProjectInfoManger.Products.AppNameEnum.AVDVideoConverter.ToString().ToLower() Then
                m_bID = "A"c : m_bITC = "V"c
            ElseIf StringHelper.RemoveWhitetext(StringHelper.RemoveWhitespace(ProjectInfoManger.AppInfo.ProductName.ToLower()), "\,|()[].- ") = ProjectInfoManger.Products.AppNameEnum.MTSConverter.ToString().ToLower() Then
                m_bID = "M"c : m_bITC = "T"c
            Else
                m_bID = "U"c : m_bITC = "N"c
            End If
        End Sub


        ''' <summary>
        ''' As a module constructor this runs once, before any member is first used. SecretKey is
        ''' called last so m_bID and m_bITC are set before CheckRegKey can read them.
        ''' </summary>
        Sub New()
            logger = LogManager.GetLogger(GetType(RegisterMgr))
            KeyName_License = "RegKey"
            KeyName_Regname = "RegName"
            KeyName_License_State = "RegKey_state"
            SecretKey()
        End Sub


        ''' <summary>
        ''' Any exception from creating ActivateKey or from VerifyKey is swallowed, and the caller
        ''' then gets the default-constructed KeyState. Stored keys and registration state are not
        ''' touched.
        ''' </summary>
        Public Function CheckRegKey(ByVal regKey As String) As KeyState
            Dim m_state As New KeyState
            Try
                Dim m_Key As New ActivateKey()
                ' Verify And assignment
                m_state = m_Key.VerifyKey(m_bID, m_bITC, regKey)
            Catch ex As Exception
            End Try
            Return m_state
        End Function


        Public Function GetKeyCode() As String
            ' Registration is reset before reading. GetKeyCode never sets it back to registered,
            ' so a caller must call ActiveSoftware after validating the returned key.
            curKeyState = enumLicenseState.stateUnRegistered
            ProjectInfoManger.AppInfo.IsRegister = False
            Dim RegKeyCode As String = String.Empty
            Dim keyCodeFilePath As String = GetKeyCodeFilePath()
            Dim keyCodeSaveLocation As enumLicenseLocation = ProjectInfoManger.AppInfo.LicenseSaveLocation

            ' A location outside these cases leaves RegKeyCode empty, and the result is then an
            ' empty string.
            Select Case keyCodeSaveLocation
                ' Get RegKey that saved in File
                Case enumLicenseLocation.locationFileForCurrentUser,
                    enumLicenseLocation.locationFileForAllUsers
                    RegKeyCode = Utils.INI.GetINI("License", "RegKey", "", keyCodeFilePath)

                ' Get RegKey that saved in Registry.
                Case enumLicenseLocation.locationRegistry
                    RegKeyCode = Utils.GetRegistry(ProjectInfoManger.AppInfo.ProductName, "RegKey", "")

                ' Both locations must hold the same RegKey.
                Case enumLicenseLocation.locationFileAndRegistry
                    Dim fileKeyCode As String = Utils.INI.GetINI("License", "RegKey", "", keyCodeFilePath)
                    Dim registryKeyCode As String = Utils.GetRegistry(ProjectInfoManger.AppInfo.ProductName, "RegKey", "")
                    ' A mismatch between the file and the registry yields an empty key, as it does
                    ' when both are empty. A registry write that failed after the file write
                    ' therefore reads back as unregistered.
                    If fileKeyCode = registryKeyCode Then
                        RegKeyCode = fileKeyCode
                    End If
            End Select

            ' Empty values skip decryption and are returned as is. The key passed here must match
            ' the one SaveKeyCode encrypts with.
            If Not String.IsNullOrEmpty(RegKeyCode) Then
                ' Do Decrypt
                RegKeyCode = Utils.DecryptString(RegKeyCode, "ACNTV3024PP0MNLL")
            End If

            ' RegCodeText is overwritten even with an empty result, discarding any key held from
            ' an earlier call.
            RegCodeText = RegKeyCode
            Return RegKeyCode
        End Function


        ''' <summary>
        ''' Uses the per-user app data path unless the location is all-users, so registry-only
        ''' storage and Clear also get the per-user path. File attributes are reapplied on every
        ''' call, including reads.
        ''' </summary>
        Private Function GetKeyCodeFilePath() As String
            ' Save to user data path
            Dim keycodePath As String = Path.Combine(Config.UserAppDataPath, "licensecode.ini")
            ' Save to program data path
            If ProjectInfoManger.AppInfo.LicenseSaveLocation = enumLicenseLocation.locationFileForAllUsers Then
                keycodePath = Path.Combine(Config.UserProgramDataPath, "licensecode.ini")
            End If
            Utils.SetFileAttributes(keycodePath, FileAttributes.Hidden Or FileAttributes.System)
            Return keycodePath
        End Function


        ''' <summary>
        ''' Encrypts RegCodeText, so callers must set it first. The RegKeyState marker is written
        ''' but never read by GetKeyCode. Exceptions are swallowed, so a partial write goes
        ''' unreported.
        ''' </summary>
        Private Sub SaveKeyCode()
            Try
                'Do simple encrypt
                Dim m_RegCodeEncrypt As String = Utils.EncryptString(RegCodeText, "ACNTV3024PP0MNLL")
                Dim regInfo As String = Utils.EncryptString("REG_VALUE_FIX", "ACNTV3024PP0MNLL")
                Dim keycodeFilePath As String = GetKeyCodeFilePath()
                Select Case ProjectInfoManger.AppInfo.LicenseSaveLocation
                    Case enumLicenseLocation.locationFileForCurrentUser,
                        enumLicenseLocation.locationFileForAllUsers
                        Utils.INI.WriteINI("License", "RegKey", m_RegCodeEncrypt, keycodeFilePath)
                        Utils.INI.WriteINI("License", "RegKeyState", regInfo, keycodeFilePath)

                    Case enumLicenseLocation.locationRegistry
                        Utils.WriteRegistry(ProjectInfoManger.AppInfo.ProductName, "RegKey", m_RegCodeEncrypt)
                        Utils.WriteRegistry(ProjectInfoManger.AppInfo.ProductName, "RegKeyState", regInfo)

                    Case enumLicenseLocation.locationFileAndRegistry
                        ' Write Regkey to file.
                        Utils.INI.WriteINI("License", "RegKey", m_RegCodeEncrypt, keycodeFilePath)
                        Utils.INI.WriteINI("License", "RegKeyState", regInfo, keycodeFilePath)
                        ' Write Regkey to registry.
                        Utils.WriteRegistry(ProjectInfoManger.AppInfo.ProductName, "RegKey", m_RegCodeEncrypt)
                        Utils.WriteRegistry(ProjectInfoManger.AppInfo.ProductName, "RegKeyState", regInfo)
                End Select
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Empties RegKey in both the INI file and the registry whatever the save location is.
        ''' RegKeyState, RegCodeText and curKeyState keep their values.
        ''' </summary>
        Public Sub Clear()
            Try
                Dim KeyCode As String = String.Empty
                Dim keycodeFilePath As String = GetKeyCodeFilePath()

                Utils.INI.WriteINI("License", "RegKey", KeyCode, keycodeFilePath)
                Utils.WriteRegistry(ProjectInfoManger.AppInfo.ProductName, "RegKey", KeyCode)

            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' Changes only in-memory state and persists nothing; SaveKeyCode handles storage.
        ''' </summary>
        Public Sub ActiveSoftware(ByVal regKey As String)
            RegCodeText = regKey
            ProjectInfoManger.AppInfo.IsRegister = True
            curKeyState = enumLicenseState.stateRegistered
        End Sub

        ''' <summary>
        ''' Registration is reset first. An empty key returns False without touching storage, while
        ''' a valid key is saved and then activated. The result is keystate.Valid, or False if
        ''' activation throws.
        ''' </summary>
        Public Function LocalRegisterProduct(ByVal keystate As KeyState, ByVal RegisterKey As String) As Boolean
            curKeyState = enumLicenseState.stateUnRegistered
            Dim _bInfo As Boolean = False
            If String.IsNullOrEmpty(RegisterKey) Then
                Return False
            End If
            Try
                If keystate.Valid Then
                    RegCodeText = RegisterKey
                    SaveKeyCode()
                    ActiveSoftware(RegisterKey)
                End If
                _bInfo = keystate.Valid
            Catch ex As Exception
            End Try
            Return _bInfo
        End Function

        Public Function WebRegisterProduct(ByVal keyState As KeyState, ByVal RegisterKey As String) As Integer
            ' v7 to v9 form a "major.minor.build" string, so 2, 1 and 0 give "2.1.0". v10 to v12
            ' form a "Year-Month-Day" string for Date.Parse.
            Dim v1 = keyState.Activiate, v2 = keyState.License, v3 = QuotaConvert(keyState.Quota), v4 = keyState.Duration,
            v5 = keyState.Timelimitation, v6 = keyState.Versiolimitation, v7 = keyState.Version1, v8 = keyState.Version2, v9 = keyState.Version3, v10 = keyState.Year, v11 = keyState.Month, v12 = keyState.Day
            Dim _web_keystr As String = OperatingRegister.GetComputerCpuID()
            Dim _timeLimited As Boolean = (v5 = 0)
            Dim _versionLimited As Boolean = (v6 = 0)
            Dim _sb1 As New StringBuilder()
            _sb1.Append(String.Concat(v7, ".", v8, ".", v9))
            Dim _sb2 As New StringBuilder()
            _sb2.Append(String.Concat(v10, "-", v11, "-", v12))

            Try
                ' Returns -2 only when the limit check fails, and 0 otherwise. Nothing is saved or
                ' marked registered here.
                Dim istimelimitedOK As Boolean = CheckTimeLimitation(keyState, _sb1.ToString(), _sb2.ToString())
                If Not istimelimitedOK Then
                    Return -2
                End If
            Catch ex As Exception
            End Try
            Return 0
        End Function


        ''' <summary>
        ''' A limit applies only when its flag in keyState equals 0. Both strings are parsed even
        ''' when their flags are nonzero, so an unparseable value makes the catch return False for
        ''' any key.
        ''' </summary>
        Private Function CheckTimeLimitation(ByVal keyState As KeyState, ByVal versionLimit As String, ByVal dateLimit As String) As Boolean
            Dim encrypt_date_check_ok As Boolean = True
            Try
                ' Rule 1 compare version
                Dim curVersion As New System.Version(ProjectInfoManger.AppInfo.Version)
                Dim limitVersion As New System.Version(versionLimit)
                ' A current version greater than the limit fails, and an equal one passes. With a
                ' limit of "2.1.0", version 2.1.1 fails and 2.1.0 passes.
                If keyState.Versiolimitation = 0 AndAlso curVersion > limitVersion Then
                    encrypt_date_check_ok = False
                    Return encrypt_date_check_ok
                End If

                ' Rule 2 compare date
                If keyState.Timelimitation = 0 Then
                    ' Get Current Date(Web-Date)
                    Dim nullableAbleDateTime As Nullable(Of DateTime) = App.GetHttpWebDate()
                    ' Falls back to the local clock when App.GetHttpWebDate returns no value.
                    If Not nullableAbleDateTime.HasValue Then
                        nullableAbleDateTime = New Nullable(Of DateTime)(Date.Now)
                    End If
                    Dim dt As Date = Date.Parse(dateLimit)
                    ' Comparing tick TimeSpans is the same as comparing the dates. The parsed
                    ' limit has no time part, so it is midnight, and the check fails from the
                    ' first tick of the limit day onward.
                    If New TimeSpan(dt.Ticks) < New TimeSpan(nullableAbleDateTime.Value.Ticks) Then
                        encrypt_date_check_ok = False
                    End If
                End If
            Catch ex As Exception
                encrypt_date_check_ok = False
            End Try
            Return encrypt_date_check_ok
        End Function


        ''' <summary>
        '''  Quota sys
        ''' </summary>
        ''' <param name="quotaValue"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function QuotaConvert(ByVal quotaValue As Integer) As Integer
            ' Maps codes 0 to 9 to 1, 2, 3, 4, 5, 10, 20, 50, 100 and Integer.MaxValue, so 6 gives
            ' 20. Any other code gives 0.
            Dim _Qcode As Integer = 0
            Select Case quotaValue
                Case 0 : _Qcode = 1
                Case 1 : _Qcode = 2
                Case 2 : _Qcode = 3
                Case 3 : _Qcode = 4
                Case 4 : _Qcode = 5
                Case 5 : _Qcode = 10
                Case 6 : _Qcode = 20
                Case 7 : _Qcode = 50
                Case 8 : _Qcode = 100
                Case 9 : _Qcode = Integer.MaxValue
                Case Else : _Qcode = 0
            End Select
            Return _Qcode
        End Function

    End Module
End Namespace
