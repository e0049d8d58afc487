' Generic object helpers: a deep copy through in-memory binary serialization, a reflective copy of
' members into an existing instance, and a list comparison that ignores order.
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Reflection

Public Module Objects
    Public Function Clone(Of T)(ByVal source As T) As T
        'Make sure the type being cloned is serializable
        If Not GetType(T).IsSerializable Then
            Throw New ArgumentException("不能克隆类型，因为它不可被序列化。", NameOf(source))
        End If
        ' The serializable check runs first, so a null source of a non-serializable type still
        ' throws.
        If source Is Nothing Then
            Return Nothing
        End If

        'Serialize this to memory
        Dim fmt As IFormatter = New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Dim ms As Stream = New MemoryStream()
        Using ms
            fmt.Serialize(ms, source)
            'Reset the memory stream position
            ms.Seek(0, SeekOrigin.Begin)
            'Deserialize the clone
            Return CType(fmt.Deserialize(ms), T)
        End Using
    End Function

    Public Sub CloneTo(Of T)(ByVal source As T, ByVal destination As T)
        Dim tType As Type = GetType(T)
        'Clone all the fields
        For Each FI As FieldInfo In tType.GetFields(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)
            FI.SetValue(destination, FI.GetValue(source))
        Next
        For Each PI As PropertyInfo In tType.GetProperties(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)
            ' Properties without a setter are skipped.
            If (PI.CanWrite) Then
                PI.SetValue(destination, PI.GetValue(source, Nothing), Nothing)
            End If
        Next
    End Sub
    Public Function CompareLists(Of T)(l1 As IList(Of T), l2 As IList(Of T)) As Boolean
        If l1.Count <> l2.Count Then
            Return False
        End If
        Dim count As Integer = 0
        For Each _i As T In l1
            ' Only membership is tested, not how many times an item occurs, so {1,1,2} against
            ' {1,2,2} returns True.
            If Not l2.Contains(_i) Then
                Return False
            End If
            count += 1
        Next
        Return count = l1.Count
    End Function
End Module
