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

''' <summary>
''' The folders that the library's Config makes on first use: the user's application data folder of
''' the default company and of each the tests name, and its temp folder. Remove deletes those that
''' were missing at New.
''' </summary>
Public Class ConfigFolders

    Private ReadOnly missing As String() = {"_Company", "Vendor One", "Vendor Two"} _
        .Select(Function(company) Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), company)) _
        .Concat({Path.Combine(Path.GetTempPath(), "CommanderUtilities")}) _
        .Where(Function(folder) Not Directory.Exists(folder)).ToArray()

    Public Sub Remove()
        For Each folder In missing.Where(AddressOf Directory.Exists)
            Directory.Delete(folder, True)
        Next
    End Sub

End Class
