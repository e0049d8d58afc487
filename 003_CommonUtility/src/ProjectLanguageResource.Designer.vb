''' <summary>
''' Strongly typed access to ProjectLanguageResource.resx.
''' </summary>
Friend Class ProjectLanguageResource

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                resourceMan = New Global.System.Resources.ResourceManager("CommonUtility.ProjectLanguageResource", GetType(ProjectLanguageResource).Assembly)
            End If
            Return resourceMan
        End Get
    End Property

    Friend Shared ReadOnly Property Common_CommWindowInfo_Handle() As String
        Get
            Return ResourceManager.GetString("Common_CommWindowInfo_Handle", resourceCulture)
        End Get
    End Property

End Class
