''' <summary>
''' Describes a partner channel by its Type string; IsVolType holds for types starting with "volz"
''' in any case or found in a fixed list.
''' </summary>
Public Class Partners

    ''' <summary>
    ''' 渠道
    ''' </summary>
    Public Property Type As String

    Public ReadOnly Property IsVolType As Boolean
        Get
            Dim hVolTypes = New String() {"aidc", "aicc", "isnc", "iscc", "ocv", "nocv"}
            Return Type.ToLower.StartsWith("volz") OrElse Utils.InArray(Type, hVolTypes)
        End Get
    End Property
End Class
