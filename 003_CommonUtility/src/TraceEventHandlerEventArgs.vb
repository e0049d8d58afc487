''' <summary>
''' Event data pairing a trace message with its TraceMsgType, both fixed at construction.
''' </summary>
Public Class TraceEventHandlerEventArgs
    Inherits EventArgs

    Public Sub New(type As TraceMsgType, message As String)
        Me.Message = message
        Me.Type = type
    End Sub

    Public ReadOnly Property Type As TraceMsgType

    Public ReadOnly Property Message As String

End Class
