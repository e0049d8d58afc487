' Holds the descriptive data for one selectable language (name, file path, icons and its loaded
' XML resources), and sorts instances alphabetically by display name when used as an IComparer.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml

Namespace LangUtils
''' <summary>
''' 语言信息
''' </summary>
Public Class LangInfo
    Implements IComparer(Of LangInfo)

    ''' <summary>
    ''' 序号 
    ''' </summary>
    Public Property ID As Integer

    ''' <summary>
    ''' 语言显示名称 
    ''' </summary>
    Public Property DisplayName As String

    ''' <summary>
    ''' 语言文件路径(含文件名)
    ''' </summary>
    Public Property FilePath As String

    ''' <summary>
    ''' 语言图标 
    ''' </summary>
    Public Property Image As Image

    Public Property Image2x As Image

    Public Property ImageFile As String

    ''' <summary>
    ''' 语言名称(英文))
    ''' </summary>
    Public Property LanguageName As String

    ''' <summary>
    ''' 资源文件 
    ''' </summary>
    Friend Property Resources As XmlDocument

    ''' <summary>
    ''' Starts every text property as an empty string rather than Nothing; Image2x is not set here
    ''' and keeps its default of Nothing.
    ''' </summary>
    Public Sub New()
        ID = 0
        DisplayName = String.Empty
        FilePath = String.Empty
        Image = Nothing
        ImageFile = String.Empty
        LanguageName = String.Empty
        Resources = Nothing
    End Sub

    ''' <summary>
    ''' Both arguments must be non-Nothing, since DisplayName is read from each. Text ordering
    ''' follows the project's Option Compare setting: "Deutsch" versus "English" returns -1, and
    ''' identical names return 0.
    ''' </summary>
    Public Function Compare(x As LangInfo, y As LangInfo) As Integer Implements IComparer(Of LangInfo).Compare
        Dim res As Integer = 1

        If x.DisplayName < y.DisplayName Then 
            res = -1
        ElseIf x.DisplayName > y.DisplayName Then
            res = 1
        Else 
            res = 0 
        End If 

        Return res 
    End Function 
End Class
End Namespace
