Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' 各画面で共通に使う戻り値・接続文字列・一覧操作・設定ファイルの処理
''' </summary>
Module basComm

    Public pRetVal As Integer = 0      '各処理の戻り値

    ''' <summary>
    ''' 処理関数の戻り値。eRetCode と同じ値を持つ(Ok = ok, Infail = failed, Other = other)。
    ''' </summary>
    Public Enum enumRetCode
        Ok = 0
        Infail = 1
        Other = 2
    End Enum

    Public Enum eRetCode
        ok = 0
        failed = 1
        other = 2
    End Enum

    ''' <summary>
    ''' Each value equals the major number that SqlConnection.ServerVersion starts with, so
    ''' pGetSQLServerVersion can test the parsed number with Enum.IsDefined.
    ''' </summary>
    Public Enum enumSQLServerVer
        vErr = 0
        v2000 = 8
        v2005 = 9
        v2008 = 10
        v2012 = 11
    End Enum

    ''' <summary>
    ''' The leading backslash lets the name be appended straight to the setting folder path.
    ''' </summary>
    Private Const mSERVER_LIST_FILE As String = "\SQLServerToolsServer.ini"  'サーバ一覧保存ファイル

    ''' <summary>
    ''' SQL Server 認証の接続文字列(パスワードは空でも可)
    ''' </summary>
    Public Function gConnectString(ByVal strServer As String, ByVal strDbName As String,
                                   ByVal strUser As String, ByVal strPass As String) As String
        ' The builder quotes values that contain semicolons or quotes, so such a password cannot
        ' break the string.
        Dim objBuilder As New SqlConnectionStringBuilder

        objBuilder.DataSource = strServer
        objBuilder.InitialCatalog = strDbName
        objBuilder.UserID = strUser
        objBuilder.Password = strPass

        Return objBuilder.ConnectionString
    End Function

    ''' <summary>
    ''' 接続先サーバのバージョン(メジャー 8/9/10/11)。それ以外及び接続失敗は vErr。
    ''' </summary>
    Public Function pGetSQLServerVersion(ByVal strServer As String, ByVal strDbName As String,
                                         ByVal strUser As String, ByVal strPass As String) As enumSQLServerVer
        Dim objConn As SqlConnection = Nothing
        Dim intMajor As Integer = 0

        ' The result stays vErr unless the open and the parse both succeed, because the empty
        ' Catch swallows their errors.
        pGetSQLServerVersion = enumSQLServerVer.vErr
        Try
            objConn = New SqlConnection(gConnectString(strServer, strDbName, strUser, strPass))
            objConn.Open()
            ' The part before the first dot is the major number: "10.50.1600" gives 10, which is
            ' v2008, while "13.0.1601" gives 13, which is not defined, so the result stays vErr.
            intMajor = CInt(Split(objConn.ServerVersion, ".")(0))
            If [Enum].IsDefined(GetType(enumSQLServerVer), intMajor) Then pGetSQLServerVersion = intMajor
        Catch ex As Exception
        Finally
            If objConn IsNot Nothing Then objConn.Close()
        End Try
    End Function

    ''' <summary>
    ''' リストに1行追加する(文字列はそのまま)。bolNoDouble が True なら既にある行は追加しない。
    ''' </summary>
    Public Sub pAddListBoxItem(ByVal strItem As String, ByVal objList As ListBox,
                               ByVal bolNoDouble As Boolean, ByVal bolTitle As Boolean, ByVal bolShowItem As Boolean,
                               ByVal bolFlag4 As Boolean, ByVal bolFlag5 As Boolean, ByVal bolFlag6 As Boolean,
                               ByVal bolFlag7 As Boolean)
        ' Items.Contains is an exact, case-sensitive match, so "Server1" and "server1" are both
        ' added.
        If bolNoDouble And objList.Items.Contains(strItem) Then Exit Sub

        '追加した行を表示する
        objList.TopIndex = objList.Items.Add(strItem)
    End Sub

    Public Sub pAddComboBoxItem(ByVal strItem As String, ByVal objCombo As ComboBox,
                                ByVal bolNoDouble As Boolean, ByVal bolFlag2 As Boolean, ByVal bolFlag3 As Boolean)
        If bolNoDouble And objCombo.Items.Contains(strItem) Then Exit Sub

        objCombo.Items.Add(strItem)
    End Sub

    ''' <summary>
    ''' 画面上(パネル内も含む)のボタンを有効/無効にする。Tag が "NOTCONTROL" のボタンは対象外。
    ''' </summary>
    Public Sub pEnabledCommandBoutton(ByVal objParent As Control, ByVal bolEnabled As Boolean,
                                      ByVal bolFlag2 As Boolean, ByVal bolFlag3 As Boolean)
        Dim ctrl As Control

        ' Non-button controls are searched recursively, so buttons inside panels at any depth are
        ' switched too.
        For Each ctrl In objParent.Controls
            If TypeOf ctrl Is Button Then
                ' pIn2String turns a missing Tag into "", and only an exact upper-case
                ' "NOTCONTROL" keeps a button unchanged.
                If pIn2String(ctrl.Tag, False, "", False) <> "NOTCONTROL" Then ctrl.Enabled = bolEnabled
            Else
                pEnabledCommandBoutton(ctrl, bolEnabled, bolFlag2, bolFlag3)
            End If
        Next
    End Sub

    ''' <summary>
    ''' メッセージラベルの表示/非表示
    ''' </summary>
    Public Sub pShowMessageLabel(ByVal objForm As Form, ByVal objLabel As Label, ByVal bolShow As Boolean,
                                 ByVal strMsg As String, ByVal intMode As Integer)
        objLabel.Text = strMsg
        objLabel.Visible = bolShow
        ' BringToFront keeps the label above overlapping controls, and Refresh repaints at once,
        ' so the text shows before a long call on the UI thread.
        objLabel.BringToFront()
        objLabel.Refresh()
    End Sub

    ''' <summary>
    ''' "[owner].[table]" を所有者とテーブル名に分ける(括弧は除く)
    ''' </summary>
    Public Sub pGetOwnerTable2div(ByVal strFullName As String, ByRef rOwner As String, ByRef rTableName As String)
        ' Mid drops the first and last characters and Split cuts once at "].[": "[dbo].[Orders]"
        ' gives "dbo" and "Orders". Without "].[" the single part fills both outputs, and input
        ' shorter than two characters makes Mid throw.
        Dim strNames() As String = Split(Mid(strFullName, 2, Len(strFullName) - 2), "].[", 2)

        rOwner = strNames(0)
        rTableName = strNames(UBound(strNames))
    End Sub

    ''' <summary>
    ''' ログテーブル名(接頭文字 + 所有者 + "_" + テーブル名)を所有者とテーブル名に分ける。
    ''' 例: l_dbo_Orders (接頭文字 l_) → dbo, Orders
    ''' </summary>
    Public Sub pGetLogOwnerTable2div(ByVal strLogTableName As String, ByVal strHead As String,
                                     ByRef rOwner As String, ByRef rTableName As String)
        ' The prefix is skipped by length without checking its text, and the split stops at the
        ' first underscore: "l_dbo_Order_Items" with "l_" gives "dbo" and "Order_Items".
        Dim strNames() As String = Split(Mid(strLogTableName, Len(strHead) + 1), "_", 2)

        rOwner = strNames(0)
        rTableName = strNames(UBound(strNames))
    End Sub

    ''' <summary>
    ''' 括弧なしの名前(PK_, IDX_, trg_)に使えない文字を "_" にする
    ''' </summary>
    Public Function pReplaceNGKeyWord(ByVal strName As String) As String
        ' Each character that is not a .NET word character, @, # or $ is replaced by itself:
        ' "Order Items-2" becomes "Order_Items_2".
        Return Regex.Replace(strName, "[^\w@#$]", "_")
    End Function

    Public Function pAddRightSpace(ByVal strText As String, ByVal intWidth As Integer) As String
        Return strText.PadRight(intWidth)
    End Function

    ''' <summary>
    ''' 数値に変換する。DBNull・空・数値以外は 0。
    ''' </summary>
    Public Function pIn2Number(ByVal objValue As Object) As Double
        ' Text counts only if IsNumeric accepts it; CDbl then uses the current culture. "abc" and
        ' "" give 0.
        If IsDBNull(objValue) OrElse Not IsNumeric(objValue) Then Return 0

        Return CDbl(objValue)
    End Function

    Public Function pcNumeric(ByVal strValue As String) As Double
        Return pIn2Number(strValue)
    End Function

    Public Function pIn2String(ByVal objValue As Object, ByVal bolFlag2 As Boolean, ByVal strFlag3 As String,
                               ByVal bolFlag4 As Boolean) As String
        If objValue Is Nothing Then Return ""

        Return objValue.ToString
    End Function

    ''' <summary>
    ''' 空白のみ又は空なら True
    ''' </summary>
    Public Function IsNull(ByVal strText As String, ByVal bolTrim As Boolean) As Boolean
        ' The Visual Basic Trim treats Nothing as "" and removes only spaces, so Nothing gives
        ' True but a tab gives False.
        Return Trim(strText) = ""
    End Function

    Public Function pAppPath() As String
        Return Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    Public Sub pCreatePath(ByVal strPath As String)
        ' CreateDirectory succeeds when the folder exists and also creates missing parents.
        Directory.CreateDirectory(strPath)
    End Sub

    Public Function pGetAppVersion(ByVal bolFull As Boolean) As String
        Return Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString
    End Function

    ''' <summary>
    ''' 設定ファイルに保存する文字列を現在のユーザーだけが戻せる形(データ保護 API、Base64)にする
    ''' </summary>
    Public Function pProtectText(ByVal strText As String) As String
        ' With CurrentUser scope only the same Windows account can unprotect the data; Base64
        ' keeps each entry on one line.
        Return Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(strText), Nothing, DataProtectionScope.CurrentUser))
    End Function

    Public Function pUnprotectText(ByVal strText As String) As String
        ' Data from another account, or text that is not Base64, makes this throw.
        Return Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(strText), Nothing, DataProtectionScope.CurrentUser))
    End Function

    ''' <summary>
    ''' サーバ一覧(setting\SQLServerToolsServer.ini)の読込(bolGet = True)/保存(False)。
    ''' 1行は "サーバ名[TAB]データベース[TAB]ユーザー[TAB]パスワード" で、パスワードを含むため
    ''' 1行ずつ pProtectText で保護して保存する。
    ''' </summary>
    Public Function pGetSaveServerName(ByVal objList As ListBox, ByVal bolGet As Boolean, ByVal bolFlag3 As Boolean) As enumRetCode
        Dim strFile As String = pAppPath() & "\setting"
        Dim strLine As String
        Dim intCnt As Integer = 0

        pGetSaveServerName = enumRetCode.Ok
        pCreatePath(strFile)
        strFile = strFile & mSERVER_LIST_FILE

        Try
            If bolGet Then
                ' A missing file returns Infail before the list is cleared, so current entries
                ' remain.
                If Not File.Exists(strFile) Then Return enumRetCode.Infail

                ' Clearing happens first, so a line that cannot be unprotected leaves the earlier
                ' lines loaded and the function returns Infail.
                objList.Items.Clear()
                For Each strLine In File.ReadAllLines(strFile)
                    If strLine <> "" Then objList.Items.Add(pUnprotectText(strLine))
                Next
            Else
                ' False overwrites the file, so it holds exactly the current items, one protected
                ' line each.
                Dim sw As New StreamWriter(strFile, False)
                For intCnt = 0 To objList.Items.Count - 1
                    sw.WriteLine(pProtectText(objList.Items(intCnt).ToString))
                Next
                sw.Close()
            End If
        Catch ex As Exception
            pGetSaveServerName = enumRetCode.Infail
        End Try
    End Function

End Module
