' MDI main window that opens numbered connection child windows and keeps its own size and position
' between runs. On load it adds the version to its title, opens the first child, loads the saved
' server list into lstDbInfo and restores its window geometry. On closing it saves the server list
' and the geometry again. GetSaveFormSetting does both the read and the write, chosen by its flag,
' using a colon-separated key file in the application's setting folder.
Imports System.IO

Public Class frmSQLServerToolsMain

    ''' <summary>
    ''' Only ever increases, so numbers are not reused: open three children, close two, and the next
    ''' one is titled [4].
    ''' </summary>
    Private mSubFormNumber As Integer = 0       'サブ画面の表示数

#Region "メイン画面イベント"
    Private Sub ShowNewForm(sender As Object, e As EventArgs) Handles objToolNew.Click
        'サブ画面のインスタンス設定
        Dim frmSubFormTmp As New frmSQLServerToolsConnDb

        frmSubFormTmp.MdiParent = Me        'サブ画面のMDI画面設定

        mSubFormNumber += 1                            'サブ画面表示数加算
        frmSubFormTmp.Text = frmSubFormTmp.Text _
                             & " [" & CStr(mSubFormNumber) & "]"
        ' The child's pFormNumber gets the same number that its title shows.
        frmSubFormTmp.pFormNumber = mSubFormNumber
        frmSubFormTmp.Show()                                  'サブ画面表示
        ''最大サイズでサブ画面表示
        frmSubFormTmp.WindowState = FormWindowState.Maximized

    End Sub
    Private Sub HelpToolStripButton_Click(sender As Object, e As EventArgs) Handles HelpToolStripButton.Click
        frmSQLServerToolsInfo.Show()
    End Sub
    Private Sub CloseAllToolStripMenuItem_Click(sender As Object,
                                                e As EventArgs)
        ' MDI 子フォームをすべて閉じます。
        For Each ChildForm As Form In Me.MdiChildren
            ChildForm.Close()
        Next
    End Sub
    Private Sub frmSQLServerToolsMain_FormClosing(sender As Object,
                                                  e As FormClosingEventArgs) _
                                                  Handles Me.FormClosing
        ''ini保存し画面を閉じる

        pRetVal = pGetSaveServerName(lstDbInfo, False, False)
        ' The server list is saved before the geometry, and the geometry save is skipped while the
        ' window is minimized.
        GetSaveFormSetting(False)

    End Sub

    Private Sub frmSQLServerToolsMain_Load(sender As Object,
                                           e As EventArgs) _
                                           Handles Me.Load
        Me.Text = Me.Text & " ver:" & pGetAppVersion(True)
        ' The first child is opened before the settings are read, so it is always numbered [1].
        Call Me.ShowNewForm(sender, e)
        'データベース情報画面に登録してある
        'サーバ一覧を取得する
        pRetVal = pGetSaveServerName(lstDbInfo, True, False)
        GetSaveFormSetting(True)

    End Sub

#End Region

    Private Sub GetSaveFormSetting(bolGet As Boolean)
        'ini初期ファイル
        Dim strFilePath As String = ""
        Dim strExMsg As String = ""
        Dim strGetData As String = ""
        Dim intPos As Integer = 0
        Dim dblTmp As Double = 0

        Dim strBasePath As String = ""
        strBasePath = pAppPath()
        strBasePath = strBasePath & "\setting"
        Call pCreatePath(strBasePath)
        ' The path is the application path plus \setting\SQLServerToolsMain.ini, and the folder is
        ' created first if needed.
        strFilePath = strBasePath & "\SQLServerToolsMain.ini"
        If bolGet = True Then
            'データ取得
            If Not File.Exists(strFilePath) Then
                ''ファイルが存在しない場合
                Exit Sub
            End If
            Try
                Dim sR As StreamReader = New StreamReader(strFilePath)
                Do
                    strGetData = sR.ReadLine                '１行読み込み

                    ' At end of file ReadLine returns Nothing, which VB treats as equal to "", so
                    ' Continue Do goes to the Loop Until test and the loop ends there.
                    If strGetData = "" Then
                        Continue Do
                    End If
                    intPos = InStr(strGetData, ":")
                    If intPos > 0 Then
                        ' The key keeps its colon: for "FORM_TOP:120", intPos is 9, the key is
                        ' "FORM_TOP:" and the value is Mid from 10, "120". The dash lines have no
                        ' colon and are ignored.
                        Select Case Mid(strGetData, 1, intPos)
                            Case "FORM_WIDTH:"
                                dblTmp = pcNumeric(Mid(strGetData, intPos + 1))
                                ' A saved width is used only if it is more than half the current
                                ' width, so with a width of 800 a saved 350 is ignored and 500 is
                                ' applied.
                                If dblTmp > (Me.Width \ 2) Then
                                    Me.Width = CInt(dblTmp)
                                End If
                            ' This key spelling must match the one the writer uses below.
                            Case "FORM_HEITH:"
                                dblTmp = pcNumeric(Mid(strGetData, intPos + 1))
                                If dblTmp > (Me.Height \ 2) Then
                                    Me.Height = CInt(dblTmp)
                                End If
                            Case "FORM_TOP:"
                                dblTmp = pcNumeric(Mid(strGetData, intPos + 1))
                                ' Top and Left are applied as saved, with no range check.
                                Me.Top = CInt(dblTmp)
                            Case "FORM_LEFT:"
                                dblTmp = pcNumeric(Mid(strGetData, intPos + 1))
                                Me.Left = CInt(dblTmp)
                        End Select
                    End If
                Loop Until strGetData Is Nothing
                sR.Close()

            Catch ex As Exception
                'エラーが発生した時の処理
                strExMsg = "ファイルからのデータ取得エラー"
            End Try
        Else
            ' A minimized window keeps the old file, so the next start keeps the last saved size.
            If Me.WindowState = FormWindowState.Minimized Then
                Exit Sub
            End If

            ' The old file is deleted first; if it still exists afterwards, the save is dropped
            ' without a message.
            If File.Exists(strFilePath) = True Then
                '保存用
                File.Delete(strFilePath)
                If File.Exists(strFilePath) = True Then
                    Exit Sub
                End If
            End If

            '保存用
            Dim sW As StreamWriter = New StreamWriter(strFilePath)
            Try
                sW.WriteLine("-------------------")
                sW.Write("FORM_WIDTH:" & Me.Width.ToString & vbCrLf)
                sW.Write("FORM_HEITH:" & Me.Height.ToString & vbCrLf)
                sW.Write("FORM_TOP:" & Me.Top.ToString & vbCrLf)
                sW.Write("FORM_LEFT:" & Me.Left.ToString & vbCrLf)
                sW.WriteLine("-------------------")

                sW.Close()
            Catch ex As MissingMethodException
                strExMsg = ex.Message
            Catch ex As Exception
                strExMsg = ex.Message
            End Try
        End If
        ' A message box appears only when one of the catch blocks has set a message.
        If strExMsg <> "" Then
            strExMsg = "画面情報読み込み/保存に失敗しました." & vbCrLf & strExMsg
            MsgBox(strExMsg, MsgBoxStyle.Critical, "確認")
        End If

    End Sub

End Class
