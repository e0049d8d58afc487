' Stand-in for the application that the updater updates (the product's own program is not part of
' this repository). When started it appends one line to started.txt beside itself, naming the
' files of its folder and then its arguments, so a caller can see that the updater started it
' again after an update (or ran it as an installer, with /S say).
Public Module Program
    Public Sub Main(args As String())
        Dim folder = AppDomain.CurrentDomain.BaseDirectory
        Dim names = Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n)
        File.AppendAllText(Path.Combine(folder, "started.txt"), String.Join(" ", names.Concat(args)) & Environment.NewLine)
    End Sub
End Module
