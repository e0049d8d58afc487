#Region "FileNameRule"
''' <summary>
''' 产生文件命名规则
''' </summary>
''' <remarks></remarks>
Public Enum FileNameRule
    ''' <summary>
    ''' Simple is 0, so an unset rule means Simple.
    ''' </summary>
    Simple
    Datetime
    Number
    Pattern
End Enum
#End Region

#Region "程序动态升级相关"
''' <summary>
''' 系统完整升级标识
''' </summary>
Public Enum ProgramUpgradeEnum
    ''' <summary>
    ''' FullyUpgraded is 0, so an unset value means full upgrade.
    ''' </summary>
    FullyUpgraded '完整升级
    SemiUpgrade '半路升级
    DoNotUpgrade '不进行升级
End Enum
#End Region

#Region "TraceMsgType"
''' <summary>
''' 跟踪消息类型
''' </summary>
Public Enum TraceMsgType
    Info
    Warning
    [Error]
End Enum
#End Region
