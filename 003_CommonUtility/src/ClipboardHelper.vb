Imports System.Windows.Forms

''' <summary>
''' クリップボード操作ヘルパクラス
''' </summary>
''' <remarks></remarks>
Public Module ClipboardHelper

#Region " GetString "
    ''' <summary>
    ''' クリップボードの文字列を取得
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetString() As String
        ' Any clipboard failure returns an empty string instead of throwing.
        Try
            Return Clipboard.GetText()
        Catch
            Return ""
        End Try
    End Function
#End Region

#Region " SetString "

    ''' <summary>
    ''' クリップボードに文字列
    ''' </summary>
    ''' <param name="str"></param>
    ''' <remarks></remarks>
    Public Sub SetString(ByVal str As String)
        ' Failures are ignored, including the exception SetText raises for a null or empty string.
        Try
            Clipboard.SetText(str)
        Catch
        End Try
    End Sub
#End Region

End Module
