<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmUpdatePlus
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmUpdatePlus))
        Me.pbDownFile = New System.Windows.Forms.ProgressBar()
        Me.panel1 = New System.Windows.Forms.Panel()
        Me.webBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.groupBox2 = New System.Windows.Forms.GroupBox()
        Me.lbState = New System.Windows.Forms.Label()
        Me.imgUpdate = New System.Windows.Forms.PictureBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.panel1.SuspendLayout()
        CType(Me.imgUpdate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pbDownFile
        '
        Me.pbDownFile.Location = New System.Drawing.Point(0, 269)
        Me.pbDownFile.MarqueeAnimationSpeed = 15
        Me.pbDownFile.Name = "pbDownFile"
        Me.pbDownFile.Size = New System.Drawing.Size(369, 25)
        Me.pbDownFile.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.pbDownFile.TabIndex = 0
        '
        'panel1
        '
        Me.panel1.Controls.Add(Me.webBrowser1)
        Me.panel1.Controls.Add(Me.groupBox2)
        Me.panel1.Controls.Add(Me.lbState)
        Me.panel1.Controls.Add(Me.pbDownFile)
        Me.panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.panel1.Location = New System.Drawing.Point(164, 0)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(406, 302)
        Me.panel1.TabIndex = 17
        '
        'webBrowser1
        '
        Me.webBrowser1.IsWebBrowserContextMenuEnabled = False
        Me.webBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.webBrowser1.MinimumSize = New System.Drawing.Size(20, 22)
        Me.webBrowser1.Name = "webBrowser1"
        Me.webBrowser1.ScriptErrorsSuppressed = True
        Me.webBrowser1.Size = New System.Drawing.Size(403, 247)
        Me.webBrowser1.TabIndex = 8
        Me.webBrowser1.WebBrowserShortcutsEnabled = False
        '
        'groupBox2
        '
        Me.groupBox2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.groupBox2.Location = New System.Drawing.Point(0, 300)
        Me.groupBox2.Name = "groupBox2"
        Me.groupBox2.Size = New System.Drawing.Size(406, 2)
        Me.groupBox2.TabIndex = 7
        Me.groupBox2.TabStop = False
        Me.groupBox2.Text = "groupBox2"
        '
        'lbState
        '
        Me.lbState.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lbState.Location = New System.Drawing.Point(3, 250)
        Me.lbState.Name = "lbState"
        Me.lbState.Size = New System.Drawing.Size(361, 17)
        Me.lbState.TabIndex = 4
        Me.lbState.Text = "lbState"
        '
        'imgUpdate
        '
        Me.imgUpdate.Dock = System.Windows.Forms.DockStyle.Left
        Me.imgUpdate.Image = CType(resources.GetObject("imgUpdate.Image"), System.Drawing.Image)
        Me.imgUpdate.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imgUpdate.Location = New System.Drawing.Point(0, 0)
        Me.imgUpdate.Name = "imgUpdate"
        Me.imgUpdate.Size = New System.Drawing.Size(164, 342)
        Me.imgUpdate.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.imgUpdate.TabIndex = 16
        Me.imgUpdate.TabStop = False
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCancel.Location = New System.Drawing.Point(424, 309)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(104, 26)
        Me.btnCancel.TabIndex = 15
        Me.btnCancel.Text = "取消"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'btnUpdate
        '
        Me.btnUpdate.BackColor = System.Drawing.SystemColors.Control
        Me.btnUpdate.Enabled = False
        Me.btnUpdate.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnUpdate.Location = New System.Drawing.Point(310, 309)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(104, 26)
        Me.btnUpdate.TabIndex = 14
        Me.btnUpdate.Text = "更新"
        Me.btnUpdate.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnUpdate.UseVisualStyleBackColor = False
        '
        'FrmUpdatePlus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(570, 342)
        Me.Controls.Add(Me.panel1)
        Me.Controls.Add(Me.imgUpdate)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnUpdate)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FrmUpdatePlus"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "软件版本更新"
        Me.TopMost = True
        Me.panel1.ResumeLayout(False)
        CType(Me.imgUpdate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pbDownFile As System.Windows.Forms.ProgressBar
    Friend WithEvents panel1 As System.Windows.Forms.Panel
    Friend WithEvents webBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents groupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents lbState As System.Windows.Forms.Label
    Friend WithEvents imgUpdate As System.Windows.Forms.PictureBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnUpdate As System.Windows.Forms.Button

End Class
