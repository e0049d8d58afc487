' Gives shared access to skin resources in the images folder beside the executable. The shared
' constructor sets that folder and the table image set before any member is used. GetImage reads a
' new file on each call, while Icon keeps one cached icon until it is replaced.
Imports System.IO

Namespace SkinImages

Public Class ResMgr
    Private Shared ico As Icon
    Private Shared defPath As String

    '表格图片资源实例
    Private Shared _tableImgs As Images

    ''' <summary>
    ''' 窗体阴影
    ''' </summary>
    Public Shared Property form_shadow As Image

    ''' <summary>
    ''' 表格图片资源实例
    ''' </summary>
    Public Shared ReadOnly Property Table As Images
        Get
            Return _tableImgs
        End Get

    End Property

    Shared Sub New()
        ico = Nothing
        '图片资源目录
        defPath = Application.StartupPath & "\images"
        _tableImgs = New ResImages()
    End Sub

    ''' <summary>
    '''  获取图片资源
    ''' </summary>
    ''' <param name="filename">图片名，相对路径</param>
    Public Shared Function GetImage(ByVal filename As String) As Image
        Dim img As Image
        Dim loaded As Boolean

        ' No separator is added, so callers pass a leading backslash: "\bg.png" becomes
        ' StartupPath\images\bg.png.
        filename = defPath + filename.TrimEnd(New Char() {})

        If filename <> "" AndAlso File.Exists(filename.Trim) Then
            ' Each call returns a new Image, and Image.FromFile keeps the file locked until that
            ' image is disposed.
            img = Image.FromFile(filename)
            loaded = img IsNot Nothing

            If loaded Then
                Return img
            End If
        End If

        ' A missing file yields Nothing rather than an exception.
        Return Nothing
    End Function

    Public Shared Property Icon As Icon
        Get
            If Not ico Is Nothing Then
                Return ico
            End If

            ''''''''''''加载默认的图标''''''''''''''''
            If (File.Exists(defPath & "\favicon.ico")) Then
                ' If favicon.ico is absent, ico stays Nothing and the file check is repeated on
                ' the next read.
                ico = Icon.ExtractAssociatedIcon(defPath & "\favicon.ico")
            End If


            Return ico
        End Get
        Set(ByVal value As Icon)
            ' Assigning Nothing makes the next read try favicon.ico again.
            ico = value
        End Set
    End Property

End Class

End Namespace
