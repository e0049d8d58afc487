<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormSkinShadow
    ''' <summary>
    ''' 必需的设计器变量。
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' 清理所有正在使用的资源。
    ''' </summary>
    ''' <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' 必需的方法 - 不要修改
    ''' 使用代码编辑器修改此方法的内容。
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        SuspendLayout()
        ' 
        ' FormSkinShadow
        ' 
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        ClientSize = New System.Drawing.Size(284, 262)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Name = "FormSkinShadow"
        ResumeLayout(False)

    End Sub
End Class
