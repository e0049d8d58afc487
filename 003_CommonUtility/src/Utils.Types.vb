' Nests shared types in Utils: zip-type choices, server action codes (Report through Update are 1
' to 4, RadioStation is 11), and a process-exit callback taking the process and an exception.
Partial Public Class Utils

#Region "Enum"
    Public Enum enumZipType
        Zip
        Zip7
    End Enum
    Public Enum enumServerActionType
        Report = 1
        License
        Feedback
        Update
        RadioStation = 11
    End Enum
#End Region

#Region "Task run process"
    Public Delegate Sub ProcessExitedEventHandler(ByVal sender As Process, ByVal ex As Exception)
#End Region


End Class
