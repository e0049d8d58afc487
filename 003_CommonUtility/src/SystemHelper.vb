''' <summary>
''' Returns a new copy of the stock application icon at small-icon size.
''' </summary>
Public Class SystemHelper

    ''' <summary>
    ''' 系统默认的小尺寸程序图标
    ''' </summary>
    Public Shared Function GetDefaultSystemSmallIcon() As Icon
        Return New Icon(SystemIcons.Application, SystemInformation.SmallIconSize)
    End Function

End Class
