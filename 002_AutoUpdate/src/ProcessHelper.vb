''' <summary>
''' Declares a class with no members.
''' </summary>
Public Class ProcessHelper

End Class
