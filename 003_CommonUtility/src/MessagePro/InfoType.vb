' Declares four message levels, numbered zero (DEBUG) to three (ERROR).
Namespace MessagePro
    Public Enum InfoType
        DEBUG
        INFO
        WARNING
        [ERROR]
    End Enum
End Namespace
