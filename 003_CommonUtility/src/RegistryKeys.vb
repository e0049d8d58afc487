' Wraps one registry hive chosen by name and creates, reads, writes and deletes keys and values
' under it by subkey path. The constructor stores the hive in a shared field, so the most recently
' constructed instance decides the hive for every instance. Each operation catches any exception
' and reports failure through its return value. SetRegVal and DelRegKeyVal only open an existing
' key, so a path must exist, for example via CreateRegKey, before values can be set there.
Imports Microsoft.Win32

Public Class RegistryKeys

    Private Shared _rootKey As RegistryKey

    ''' <summary>
    ''' Matching is case-insensitive through ToUpper, and any unrecognized name falls back to
    ''' HKEY_CURRENT_USER.
    ''' </summary>
    Public Sub New(ByVal RootKey As String)
        Select Case RootKey.ToUpper
            Case "HKEY_LOCAL_MACHINE"
                _rootKey = Registry.LocalMachine
            Case "HKEY_CURRENT_USER"
                _rootKey = Registry.CurrentUser
            Case "HKEY_USERS"
                _rootKey = Registry.Users
            Case "HKEY_CURRENT_CONFIG"
                _rootKey = Registry.CurrentConfig
            Case "HKEY_PERFORMANCE_DATA"
                _rootKey = Registry.PerformanceData
            Case "HKEY_CLASSES_ROOT"
                _rootKey = Registry.ClassesRoot
            Case "HKEY_DYN_DATA"
                _rootKey = Registry.DynData
            Case Else
                _rootKey = Registry.CurrentUser
        End Select
    End Sub

    ''' <summary>
    ''' The field is shared, so closing it affects every instance of the class.
    ''' </summary>
    Public Sub CloseRootKey()
        _rootKey.Close()
    End Sub

    Public Function CreateRegKey(ByVal keypath As String) As RegistryKey
        Try
            Return _rootKey.CreateSubKey(keypath)
        Catch
            Return Nothing
        End Try
    End Function
    Public Function DelRegKeyVal(ByVal keypath As String, ByVal keyname As String) As Boolean
        Try
            _rootKey.OpenSubKey(keypath, True).DeleteValue(keyname)
            Return True
        Catch
            Return False
        End Try
    End Function
    Public Function DelRegSubKey(ByVal keypath As String) As Boolean
        Try
            ' DeleteSubKey throws when the key still has subkeys, so this returns False for them,
            ' while DelRegSubKeyTree removes the whole branch.
            _rootKey.DeleteSubKey(keypath)
            Return True
        Catch
            Return False
        End Try
    End Function
    Public Function DelRegSubKeyTree(ByVal keypath As String) As Boolean
        Try
            _rootKey.DeleteSubKeyTree(keypath)
            Return True
        Catch
            Return False
        End Try
    End Function
    Public Function GetRegVal(ByVal keypath As String, ByVal keyname As String, ByVal def As String) As String
        Try
            ' A missing key makes OpenSubKey return Nothing, so the call throws and def is
            ' returned, while a missing value yields def through GetValue.
            Return _rootKey.OpenSubKey(keypath).GetValue(keyname, def).ToString()
        Catch
            Return def
        End Try
    End Function
    Public Function SetRegVal(ByVal keypath As String, ByVal keyname As String, ByVal keyval As String) As Boolean
        Try
            _rootKey.OpenSubKey(keypath, True).SetValue(keyname, keyval)
            Return True
        Catch
            Return False
        End Try
    End Function
End Class
