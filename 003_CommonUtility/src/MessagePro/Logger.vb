' Shared logging helpers that tag each message with the calling method's type and method name,
' then write it through one Log instance shared by every call. The caller is read from stack frame
' 1, the method that called the helper. error logs the tagged text as is at ERRO level. wtf, i and
' w first pass the tagged text through Utils.EncryptString, then add a marker ("wtf - ", "I - ",
' "W - ") and log at ERRO, INFO or WARN.
Imports log4net

Namespace MessagePro
Public Class Logger

    Public Sub New()
    End Sub

    Private Shared _log As Log = Nothing
    ''' <summary>
    ''' Created on first access with Config.CommUtilitiesLogFile and the product version, then
    ''' reused for every later message.
    ''' </summary>
    Friend Shared ReadOnly Property CurrentLog As Log
        Get
            If _log Is Nothing Then
                _log = New Log(Config.CommUtilitiesLogFile, Application.ProductVersion)
            End If

            Return _log
        End Get
    End Property

    Friend Shared Sub [error](ByVal content As Object)
        Dim typeName As String = String.Empty
        Dim methodName As String = String.Empty
        Dim message As String = Nothing

        Try
            ' Frame 0 is this helper and frame 1 its caller. A constructor caller yields a
            ' ConstructorInfo, so TryCast gives Nothing and the tag is skipped. Any failure here
            ' is swallowed, so logging still proceeds untagged.
            Dim mth As System.Reflection.MethodInfo = TryCast(New System.Diagnostics.StackTrace().GetFrames()(1).GetMethod(), System.Reflection.MethodInfo)

            If mth IsNot Nothing Then
                methodName = mth.Name
                typeName = mth.DeclaringType.Name
            End If
        Catch ex As Exception
        End Try

        message = content.ToString
        ' Both names must be found before the tag is added; for example, Foo.Bar logging "x" gives
        ' "[Foo][Bar] x".
        If Not String.IsNullOrEmpty(typeName) AndAlso Not String.IsNullOrEmpty(methodName) Then
            message = String.Format("[{0}][{1}] {2}", typeName, methodName, content.ToString)
        End If

        CurrentLog.log(enumLogType.ERRO, message)
    End Sub

    Friend Shared Sub wtf(ByVal content As Object)
        Dim typeName As String = String.Empty
        Dim methodName As String = String.Empty

        Try
            Dim mth As System.Reflection.MethodInfo = TryCast(New System.Diagnostics.StackTrace().GetFrames()(1).GetMethod(), System.Reflection.MethodInfo)
            If mth IsNot Nothing Then
                methodName = mth.Name
                typeName = mth.DeclaringType.Name
            End If
        Catch ex As Exception
        End Try

        If Not String.IsNullOrEmpty(typeName) AndAlso Not String.IsNullOrEmpty(methodName) Then
            content = String.Format("[{0}][{1}] {2}", typeName, methodName, content)
        End If
        ' The whole tagged text is passed through Utils.EncryptString, and only the "wtf - "
        ' marker stays outside it.
        content = "wtf - " + Utils.EncryptString(CStr(content), "")

        CurrentLog.log(enumLogType.ERRO, CStr(content))
    End Sub

    Public Shared Sub i(ByVal content As String)
        Dim typeName As String = String.Empty
        Dim methodName As String = String.Empty
        Dim message As String = Nothing

        Try
            Dim mth As System.Reflection.MethodInfo = TryCast(New System.Diagnostics.StackTrace().GetFrames()(1).GetMethod(), System.Reflection.MethodInfo)
            If mth IsNot Nothing Then
                methodName = mth.Name
                typeName = mth.DeclaringType.Name
            End If
        Catch ex As Exception
        End Try

        message = content
        If Not String.IsNullOrEmpty(typeName) AndAlso Not String.IsNullOrEmpty(methodName) Then
            message = String.Format("[{0}][{1}] {2}", typeName, methodName, content)
        End If
        ' As in wtf, the marker goes in front of the EncryptString output, so the level marker
        ' stays outside the transformed text.
        message = "I - " + Utils.EncryptString(message, "")

        CurrentLog.log(enumLogType.INFO, message)
    End Sub

    Public Shared Sub w(ByVal content As String)
        Dim typeName As String = String.Empty
        Dim methodName As String = String.Empty
        Dim message As String = Nothing

        Try
            Dim mth As System.Reflection.MethodInfo = TryCast(New System.Diagnostics.StackTrace().GetFrames()(1).GetMethod(), System.Reflection.MethodInfo)
            If mth IsNot Nothing Then
                methodName = mth.Name
                typeName = mth.DeclaringType.Name
            End If
        Catch ex As Exception
        End Try

        message = content
        If Not String.IsNullOrEmpty(typeName) AndAlso Not String.IsNullOrEmpty(methodName) Then
            message = String.Format("[{0}][{1}] {2}", typeName, methodName, content)
        End If
        ' Same steps as i, but logged at WARN with a "W - " marker.
        message = "W - " + Utils.EncryptString(message, "")

        CurrentLog.log(enumLogType.WARN, message)
    End Sub

End Class
End Namespace
