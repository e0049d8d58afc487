''' <summary>
''' Strongly typed access to ProjectAssertResource.resx.
''' </summary>
Friend Class ProjectAssertResource

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                resourceMan = New Global.System.Resources.ResourceManager("CommonUtility.ProjectAssertResource", GetType(ProjectAssertResource).Assembly)
            End If
            Return resourceMan
        End Get
    End Property

    Friend Shared ReadOnly Property Common_CommWindowInfo_Rectangle() As String
        Get
            Return ResourceManager.GetString("Common_CommWindowInfo_Rectangle", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Common_CommWindowInfo_Win32Wrapper() As String
        Get
            Return ResourceManager.GetString("Common_CommWindowInfo_Win32Wrapper", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Common_CommWindowInfo_IconSize() As String
        Get
            Return ResourceManager.GetString("Common_CommWindowInfo_IconSize", resourceCulture)
        End Get
    End Property

End Class
