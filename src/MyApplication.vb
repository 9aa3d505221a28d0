Namespace My
    ''' <summary>
    ''' 起動処理:メイン画面(既定のインスタンス)を開く
    ''' </summary>
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            ' The form's default instance is assigned, so code elsewhere that names
            ' frmSQLServerToolsMain reaches this same window.
            Me.MainForm = Global.obdaTo.frmSQLServerToolsMain
        End Sub
    End Class
End Namespace
