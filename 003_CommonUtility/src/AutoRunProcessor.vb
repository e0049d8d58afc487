' Adds, removes or checks a per-user startup entry under the current user's Run registry key.
' SetAutoRun stores the given name in the shared main_value_name field, then either writes the
' executable path under that name or deletes that value. As a result, IsAutoRun afterwards checks
' whichever name was set last. Each method reports failure as False instead of throwing.
Imports Microsoft.Win32

''' <summary>
''' 开机自动启动的处理类
''' </summary>
Public Class AutoRunProcessor

    ''' <summary>
    ''' 要向注册表中添加的value名称
    ''' </summary>
    Private Shared main_value_name As String = CommonUtility.ProjectInfoManger.AppInfo.ProductName


    ''' <summary>
    ''' 取消开机自动运行
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function SetAutoRunWhenWinStart() As Boolean
        Try
            Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)

            ' This deletes the value, not the key. A missing key makes OpenSubKey return Nothing,
            ' and a missing value makes DeleteValue throw; both end in False.
            reg.DeleteValue(main_value_name)
            Return True
        Catch exp As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 设置开机自动运行
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function SetAutoRunWhenWinStartFromExePath() As Boolean
        Try
            Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)

            reg.SetValue(main_value_name, System.Windows.Forms.Application.ExecutablePath & "")
            Return True
        Catch exp As Exception
            Return False
        End Try
    End Function

    Public Shared Function IsAutoRun() As Boolean
        Try
            ' GetValue returns the supplied default Nothing when the key or value is absent, so
            ' any stored data counts as auto-run being enabled.
            Dim ret As Object = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Run", main_value_name, Nothing)
            Return ret IsNot Nothing
        Catch exp As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 设置是否开机自动运行
    ''' </summary>
    ''' <param name="runWhenWinStart">True: 开机自动运行，否则不自动运行</param>
    ''' <param name="ProgramName">主程序名</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SetAutoRun(ByVal runWhenWinStart As Boolean, ByVal ProgramName As String) As Boolean
        main_value_name = ProgramName
        If (runWhenWinStart) Then
            Return SetAutoRunWhenWinStartFromExePath()
        Else
            Return SetAutoRunWhenWinStart()
        End If
    End Function


End Class
