''' <summary>
''' Settings shared by the updater.
''' </summary>
Public Class Configer
    ''' <summary>
    ''' The date format at the start of each log line.
    ''' </summary>
    Public Const LOG_DATE_FORMAT As String = "yyyy-MM-dd HH:mm:ss.fff"
End Class
