' Turns hotkey text such as "Control + Alt + F5" into Windows Forms Keys values, registers each
' combination with the operating system for one window, and dispatches incoming hotkey messages to
' stored handlers. RegisterHotkeys must run first: it records the window handle, then for each
' entry parses the modifiers and key and passes them to RegisterKey. RegisterKey calls
' RegisterHotKey under a running id and maps that id to the handler. The owning window forwards
' its messages to HandleMessages, which looks the id up in the same map. UnRegisterHotkeys
' releases every mapped id and clears the map and window handle, while names that failed to
' register are kept for GetFailedKeyNames.
Imports System.Windows.Forms
Imports log4net
Imports NativeInterop.NativeMethods

Namespace keyboard
Public Module HotkeyHelper
    Private ReadOnly log As ILog = LogManager.GetLogger(GetType(HotkeyHelper))

    'Declare the handles
    Private mHwnd As IntPtr = IntPtr.Zero

    'Declare a counter
    Private mId As Integer = 1

    ''' <summary>
    ''' Raw key strings whose registration returned False in the latest RegisterHotkeys call; the
    ''' list is cleared at the start of each call.
    ''' </summary>
    Private mFailedKeyNames As List(Of String) = New List(Of String)

    'Declare a Dictionary of hotkeys to keep track of the keys registered
    Private mHotkeyHandlers As Dictionary(Of Integer, HotKeyHandler) = New Dictionary(Of Integer, HotKeyHandler)

    Private ReadOnly Property HasFailedKeys As Boolean
        Get
            Return mFailedKeyNames.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Joins the failed key strings in list order with no separator, giving an empty string when
    ''' none failed.
    ''' </summary>
    Public Function GetFailedKeyNames() As String
        Dim msg As String = ""
        Dim k As Integer = 0
        Dim hasFailed As Boolean = (k < mFailedKeyNames.Count)
        While (hasFailed)
            msg = msg + mFailedKeyNames(k)
            k = k + 1
            hasFailed = (k < mFailedKeyNames.Count)
        End While
        Return msg
    End Function

    ''' <summary>
    ''' Returns a Keys enum from a string
    ''' </summary>
    ''' <param name="hotkey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetHotkeyFromString(ByVal hotkey As String) As Keys
        ' Keys.None is returned for null, empty or unparsable input, and RegisterKey treats it as
        ' nothing to register.
        Dim key As Keys = Keys.None

        Dim isValidKeyCode As Boolean = Not String.IsNullOrEmpty(hotkey)

        If (isValidKeyCode) Then
            ' Only the text after the last '+' is the key, so "Control + Alt + F5" becomes "F5"
            ' and parses to Keys.F5; a lone '+' at index 0 is not treated as a separator.
            Dim hasModifiers As Boolean = hotkey.LastIndexOf("+"c) > 0

            If (hasModifiers) Then
                hotkey = hotkey.Remove(0, hotkey.LastIndexOf("+"c) + 1).Trim()
            End If

            Try
                ' Enum.Parse with this overload is case-sensitive and also accepts numeric
                ' strings.
                key = DirectCast(System.Enum.Parse(GetType(System.Windows.Forms.Keys), hotkey), Keys)
            Catch ex As Exception
                log.ErrorFormat("Unable to parse key string:{0}", hotkey, ex.Message)
            End Try
        End If

        Return key
    End Function

    Public Function GetHotkeyModifiersFromString(ByVal modifiersString As String) As Keys
        Dim modifiers As Keys = Keys.None

        Dim hasModifiers As Boolean = Not String.IsNullOrEmpty(modifiersString)

        If (hasModifiers) Then
            ' Matching is a case-insensitive substring search over the whole string, key part
            ' included, so "Control + Alt + F5" yields Keys.Control Or Keys.Alt.
            Dim ctrlPresent = modifiersString.ToLower().Contains("control")
            Dim altPresent = modifiersString.ToLower().Contains("alt")
            Dim winPresent = modifiersString.ToLower().Contains("windows")
            Dim shiftPresent = modifiersString.ToLower().Contains("shift")

            If (ctrlPresent) Then
                modifiers = modifiers Or Keys.Control
            End If
            If (altPresent) Then
                modifiers = modifiers Or Keys.Alt
            End If
            If (winPresent) Then
                ' Windows is carried as Keys.LWin, which sits in the key-code bits rather than the
                ' modifier bits; RegisterKey looks for it there.
                modifiers = modifiers Or Keys.LWin
            End If
            If (shiftPresent) Then
                modifiers = modifiers Or Keys.Shift
            End If
        End If

        Return modifiers

    End Function


    'Process Windows messages; returns True for every WM_HOTKEY message
    Public Function HandleMessages(ByRef m As Message) As Boolean
        Dim notHotkey As Boolean = Not (m.Msg = &H312) 'WM_HOTKEY

        If (notHotkey) Then
            ' Other messages return False so the caller can process them normally.
            Return False
        End If

        SyncLock (mHotkeyHandlers)

            'Get the keyCode
            Dim keyCode As Integer = CInt(m.WParam)

            ' WParam carries the id given to RegisterHotKey, which is the mId value stored as the
            ' dictionary key when the handler was added; True is still returned when no handler
            ' matches.
            If (mHotkeyHandlers.ContainsKey(keyCode) AndAlso mHotkeyHandlers(keyCode) IsNot Nothing) Then
                mHotkeyHandlers(keyCode).Invoke()
            End If

        End SyncLock

        Return True
    End Function

    'Create a registration function to register and manage the keys
    Public Function RegisterHotkeys(ByVal hwnd As IntPtr, ByVal hotkeyInfoList As List(Of HotkeyInfo)) As Boolean
        ' The handle is stored before any registration because RegisterKey reads it, and
        ' UnRegisterHotkeys later uses it to release the same ids.
        mHwnd = hwnd 'Set window hWnd

        'Clear failed keys string
        mFailedKeyNames.Clear()

        Dim allOK As Boolean = True

        ' Entries with empty key text or "None" are skipped without touching RegisteredOK.
        For Each hotkeyInfo As HotkeyInfo In hotkeyInfoList

            'If the key info is empty go to the next item
            If (String.IsNullOrEmpty(hotkeyInfo.Key) OrElse (hotkeyInfo.Key = "None")) Then
                Continue For
            End If

            Try

                'Register the key
                Dim modifiers = GetHotkeyModifiersFromString(hotkeyInfo.Key)
                Dim key = GetHotkeyFromString(hotkeyInfo.Key)

                Dim registeredOK As Boolean = RegisterKey(modifiers, key, hotkeyInfo.Handler)

                If (registeredOK) Then

                    hotkeyInfo.RegisteredOK = True

                Else

                    mFailedKeyNames.Add(hotkeyInfo.Key)
                    allOK = False
                    hotkeyInfo.RegisteredOK = False

                End If

            Catch ex As Exception
                ' The exception is logged and the loop continues, leaving that entry's
                ' RegisteredOK and allOK unchanged.
                log.ErrorFormat("Unable to registerKey {0}:{1}", hotkeyInfo.Key, ex.Message)
            End Try

        Next

        Return allOK
    End Function

    Private Function RegisterKey(ByVal modifiers As Keys, ByVal key As Keys, ByVal handler As Object) As Boolean
        Dim ret As Boolean

        Dim mods As UInteger

        Dim noKey As Boolean = (key = Keys.None)
        If (noKey) Then
            ret = False
            Return ret
        End If

        'Convert the parameters to UInteger
        mods = 0

        ' Example: Keys.Control Or Keys.Alt gives mods = 1 Or 2 = 3.
        If ((modifiers And Keys.Alt) > 0) Then
            mods = mods Or 1   'KeyModifiers.Alt = 1
        End If

        If ((modifiers And Keys.Control) > 0) Then
            mods = mods Or 2   'KeyModifiers.Control = 2
        End If

        If ((modifiers And Keys.Shift) > 0) Then
            mods = mods Or 4   'KeyModifiers.Shift = 4
        End If

        ' Masking with Keys.KeyCode isolates the LWin value set by GetHotkeyModifiersFromString.
        If ((modifiers And Keys.KeyCode) = Keys.LWin) OrElse ((modifiers And Keys.KeyCode) = Keys.RWin) Then
            mods = mods Or 8   'KeyModifiers.Win = 8
        End If

        'Call the WINAPI to register the key
        Dim registrationFailed As Boolean = Not User32.RegisterHotKey(mHwnd, mId, mods, CUInt(key))

        If registrationFailed Then
            log.WarnFormat("Unable to register key:{0} Already in use ?", modifiers, key)
            ret = False
        Else
            log.DebugFormat("RegisterKey FAILED for {0}:{1}:{2} Already in use ? Returning False", mHwnd.ToString(), mods.ToString(), key.ToString())

            'Add the key to the list with its associated ID 
            mHotkeyHandlers.Add(mId, CType(handler, HotKeyHandler))

            'Increment the counter
            mId = mId + 1

            ' mId only advances after a successful registration, so a failed attempt's id is
            ' reused by the next key; it is never reset, so ids keep rising across
            ' re-registrations.
            ret = True
        End If

        Return ret
    End Function

    'Create an unregister function to unregister the hotkeys
    Public Sub UnRegisterHotkeys()

        Try

            ' If an UnregisterHotKey call throws, the remaining ids are not visited, yet the map
            ' and handle are still cleared below.
            For Each pair As KeyValuePair(Of Integer, HotKeyHandler) In mHotkeyHandlers

                'Unregister the HotKey
                User32.UnregisterHotKey(mHwnd, pair.Key)

            Next
        Catch ex As Exception
            log.ErrorFormat("Unable to unregister all hotkeys:" + ex.Message)
        End Try

        mHotkeyHandlers.Clear()
        mHwnd = IntPtr.Zero
    End Sub

End Module
End Namespace
