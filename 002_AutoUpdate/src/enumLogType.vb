''' <summary>
''' Three log entry kinds, INFO, WARN and ERRO, with values 0 to 2.
''' </summary>
Public Enum enumLogType
    INFO = 0
    WARN = 1
    ERRO = 2
End Enum
