''' <summary>
''' A test class that works in its own new temporary folder, removed after each test.
''' </summary>
Public MustInherit Class TempFolderTest
    Implements IDisposable

    Protected ReadOnly root As String = Path.Combine(Path.GetTempPath(), "cu-" & Guid.NewGuid().ToString("N"))

    Protected Sub New()
        Directory.CreateDirectory(root)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(root) Then Directory.Delete(root, True)
    End Sub

End Class
