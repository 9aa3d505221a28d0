Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program as its Sub Main does, on an STA thread of its own, and runs a test body on
''' that thread once the main window is up; closes the main window afterwards.
''' </summary>
Friend Class Program

    Public Shared ReadOnly AppDir As String = Path.GetDirectoryName(GetType(frmSQLServerToolsMain).Assembly.Location)

    Public Shared Sub Run(body As Action(Of frmSQLServerToolsMain), Optional keepSettings As Boolean = False)
        If Not keepSettings Then
            For Each folder In {"setting", "log"}
                If Directory.Exists(Path.Combine(AppDir, folder)) Then Directory.Delete(Path.Combine(AppDir, folder), True)
            Next
        End If
        Dim failure As ExceptionDispatchInfo = Nothing
        Dim thread As New Thread(
            Sub()
                Dim started = False
                Dim onIdle As EventHandler =
                    Sub(sender, e)
                        If started Then Return
                        started = True
                        Dim main = Application.OpenForms.OfType(Of frmSQLServerToolsMain)().Single()
                        Try
                            body(main)
                        Catch ex As Exception
                            failure = ExceptionDispatchInfo.Capture(ex)
                        Finally
                            main.Close()
                        End Try
                    End Sub
                AddHandler Application.Idle, onIdle
                Try
                    Global.obdaTo.My.MyApplication.Main(New String() {})
                Finally
                    RemoveHandler Application.Idle, onIdle
                End Try
            End Sub)
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        Assert.True(thread.Join(TimeSpan.FromMinutes(3)), "the program did not end")
        failure?.Throw()
    End Sub

    ''' <summary>Fills the first connection window with the sample's login and presses 接続.</summary>
    Public Shared Function Connect(main As frmSQLServerToolsMain, Optional password As String = "obdato") As frmSQLServerToolsConnDb
        Dim conn = DirectCast(main.MdiChildren(0), frmSQLServerToolsConnDb)
        Dim port = Environment.GetEnvironmentVariable("SQLSTUB_PORT")
        conn.CmbServer.Text = "127.0.0.1" & If(String.IsNullOrEmpty(port) OrElse port = "1433", "", "," & port)
        conn.TxtDbName.Text = "sample"
        conn.TxtUser.Text = "obdato"
        conn.TxtPass.Text = password
        conn.CmdConnect.PerformClick()
        Return conn
    End Function

    Public Shared Function Items(list As ListBox) As String()
        Return list.Items.Cast(Of Object)().Select(Function(item) item.ToString()).ToArray()
    End Function

    ''' <summary>Raises a control's Click or DoubleClick as the mouse would.</summary>
    Public Shared Sub Raise(control As Control, eventName As String)
        GetType(Control).GetMethod("On" & eventName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub

End Class

''' <summary>
''' Answers the message boxes that open while it lives, in order (then No, or OK where there is no No),
''' and keeps their texts.
''' </summary>
Friend Class Dialogs
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly answers As Queue(Of DialogResult)
    Private ReadOnly timer As New System.Windows.Forms.Timer With {.Interval = 50}

    Public Sub New(ParamArray answers As DialogResult())
        Me.answers = New Queue(Of DialogResult)(answers)
        AddHandler timer.Tick, AddressOf Answer
        timer.Start()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Visible).ToList()
            Texts.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
            Dim answer = If(answers.Count > 0, answers.Dequeue(), DialogResult.No)
            Dim buttons = box.Controls.OfType(Of Button)()
            Dim button = If(buttons.FirstOrDefault(Function(b) b.DialogResult = answer), buttons.First())
            button.PerformClick()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub

End Class

''' <summary>
''' The sample database behind the stand-in, reached with psql (.ci/sqlserver sets PGHOST and the rest).
''' </summary>
Friend Module Sample

    Public Function Psql(sql As String) As String
        Dim info As New ProcessStartInfo("psql", "-X -q -A -t -v ON_ERROR_STOP=1") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using process = System.Diagnostics.Process.Start(info)
            process.StandardInput.Write(sql)
            process.StandardInput.Close()
            Dim output = process.StandardOutput.ReadToEnd()
            Dim errors = process.StandardError.ReadToEnd()
            process.WaitForExit()
            If process.ExitCode <> 0 Then Throw New InvalidOperationException(errors)
            Return output.Trim()
        End Using
    End Function

    ''' <summary>Clears the program's pooled connections, then rebuilds the sample (dropping the tests' schema audit too).</summary>
    Public Sub Reset()
        Dim folder = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(folder.FullName, "stubs", "sample.sql"))
            folder = folder.Parent
        Loop
        SqlConnection.ClearAllPools()
        Psql("DROP SCHEMA IF EXISTS audit CASCADE;" & File.ReadAllText(Path.Combine(folder.FullName, "stubs", "sample.sql")))
    End Sub

End Module
