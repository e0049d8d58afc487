''' <summary>
''' Strongly typed access to DTOSummary.resx.
''' </summary>
Friend Class DTOSummary

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                resourceMan = New Global.System.Resources.ResourceManager("CommonUtility.DTOSummary", GetType(DTOSummary).Assembly)
            End If
            Return resourceMan
        End Get
    End Property

    Friend Shared ReadOnly Property formattedSecondStrDay() As String
        Get
            Return ResourceManager.GetString("formattedSecondStrDay", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property formattedSecondStr() As String
        Get
            Return ResourceManager.GetString("formattedSecondStr", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property twoDigitFormattedSecondStr() As String
        Get
            Return ResourceManager.GetString("twoDigitFormattedSecondStr", resourceCulture)
        End Get
    End Property

End Class
