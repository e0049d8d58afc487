Imports log4net

Namespace MessagePro
    ''' <summary>
    ''' 日志信息输出枚举
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum enumLogType
        ''' <summary>
        ''' There is no DEBUG level here. INFO is 0, but it is 1 in InfoType.
        ''' </summary>
        INFO
        WARN
        ERRO
    End Enum

End Namespace
