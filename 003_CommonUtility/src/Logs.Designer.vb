''' <summary>
''' Strongly typed access to Logs.resx.
''' </summary>
Friend Class Logs

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                resourceMan = New Global.System.Resources.ResourceManager("CommonUtility.Logs", GetType(Logs).Assembly)
            End If
            Return resourceMan
        End Get
    End Property

    Friend Shared ReadOnly Property LBLogCaption() As String
        Get
            Return ResourceManager.GetString("LBLogCaption", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property errorString() As String
        Get
            Return ResourceManager.GetString("errorString", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property LBLogInfo() As String
        Get
            Return ResourceManager.GetString("LBLogInfo", resourceCulture)
        End Get
    End Property

End Class
