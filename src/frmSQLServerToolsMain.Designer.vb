<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSQLServerToolsMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSQLServerToolsMain))
        objTool = New ToolStrip()
        objToolNew = New ToolStripButton()
        ToolStripSeparator1 = New ToolStripSeparator()
        HelpToolStripButton = New ToolStripButton()
        objStatus = New StatusStrip()
        objStatusLabel = New ToolStripStatusLabel()
        lstDbInfo = New ListBox()
        lblMessage = New Label()
        objTool.SuspendLayout()
        objStatus.SuspendLayout()
        SuspendLayout()
        ' 
        ' objTool
        ' 
        objTool.Items.AddRange(New ToolStripItem(){objToolNew, ToolStripSeparator1, HelpToolStripButton})
        objTool.Location = New Point(0, 0)
        objTool.Name = "objTool"
        objTool.Size = New Size(706, 25)
        objTool.TabIndex = 6
        objTool.Text = "ToolStrip"
        ' 
        ' objToolNew
        ' 
        objToolNew.DisplayStyle = ToolStripItemDisplayStyle.Image
        objToolNew.Image = CType(resources.GetObject("objToolNew.Image"), Image)
        objToolNew.ImageTransparentColor = Color.Black
        objToolNew.Name = "objToolNew"
        objToolNew.Size = New Size(23, 22)
        objToolNew.Text = "DB情報"
        ' 
        ' ToolStripSeparator1
        ' 
        ToolStripSeparator1.Name = "ToolStripSeparator1"
        ToolStripSeparator1.Size = New Size(6, 25)
        ' 
        ' HelpToolStripButton
        ' 
        HelpToolStripButton.DisplayStyle = ToolStripItemDisplayStyle.Image
        HelpToolStripButton.Image = CType(resources.GetObject("HelpToolStripButton.Image"), Image)
        HelpToolStripButton.ImageTransparentColor = Color.Black
        HelpToolStripButton.Name = "HelpToolStripButton"
        HelpToolStripButton.Size = New Size(23, 22)
        HelpToolStripButton.Text = "ヘルプ"
        ' 
        ' objStatus
        ' 
        objStatus.Items.AddRange(New ToolStripItem(){objStatusLabel})
        objStatus.Location = New Point(0, 572)
        objStatus.Name = "objStatus"
        objStatus.Size = New Size(706, 22)
        objStatus.TabIndex = 7
        objStatus.Text = "StatusStrip"
        ' 
        ' objStatusLabel
        ' 
        objStatusLabel.Name = "objStatusLabel"
        objStatusLabel.Size = New Size(0, 17)
        ' 
        ' lstDbInfo
        ' 
        lstDbInfo.FormattingEnabled = True
        lstDbInfo.ItemHeight = 12
        lstDbInfo.Location = New Point(12, 50)
        lstDbInfo.Name = "lstDbInfo"
        lstDbInfo.Size = New Size(313, 76)
        lstDbInfo.TabIndex = 9
        lstDbInfo.Visible = False
        ' 
        ' lblMessage
        ' 
        lblMessage.BackColor = Color.Yellow
        lblMessage.BorderStyle = BorderStyle.Fixed3D
        lblMessage.Location = New Point(215, 286)
        lblMessage.Name = "lblMessage"
        lblMessage.Size = New Size(369, 27)
        lblMessage.TabIndex = 11
        lblMessage.Text = "-"
        lblMessage.TextAlign = ContentAlignment.MiddleCenter
        lblMessage.Visible = False
        ' 
        ' frmSQLServerToolsMain
        ' 
        AutoScaleDimensions = New SizeF(6F, 12F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(706, 594)
        Controls.Add(lblMessage)
        Controls.Add(lstDbInfo)
        Controls.Add(objTool)
        Controls.Add(objStatus)
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        IsMdiContainer = True
        Name = "frmSQLServerToolsMain"
        Text = "SQLServerTools"
        objTool.ResumeLayout(False)
        objTool.PerformLayout()
        objStatus.ResumeLayout(False)
        objStatus.PerformLayout()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents HelpToolStripButton As ToolStripButton
    Friend WithEvents objStatusLabel As ToolStripStatusLabel
    Friend WithEvents objStatus As StatusStrip
    Friend WithEvents objToolNew As ToolStripButton
    Friend WithEvents objTool As ToolStrip
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents lstDbInfo As ListBox
    Friend WithEvents lblMessage As Label
End Class
