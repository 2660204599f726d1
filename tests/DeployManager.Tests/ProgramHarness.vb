Imports System.IO
Imports System.Reflection
Imports DeployManager
Imports Oracle.ManagedDataAccess.Client

''' <summary>
''' Runs the program's own code for a test: fresh stand-in databases (REPO, DEV, TEST, PROD through
''' tnsnames.ora), the repository created through the program's dialog at the first start, the main
''' form Form1 (the default instance, as the program uses it) started and loaded, and every message
''' box and modal dialog answered while it runs. Message texts are kept in Messages.
''' </summary>
Public Class ProgramHarness
    Implements IDisposable

    Public Const RepoConnection As String = "Data Source=REPO;User ID=DBMAN;Password=dbman"
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "dm-tests", Guid.NewGuid().ToString("N"))
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>Answers for the next message boxes; without one the first button is pressed.</summary>
    Public ReadOnly Answers As New Queue(Of DialogResult)
    Private ReadOnly _dialogs As New Dictionary(Of Type, Action(Of Form))
    Private ReadOnly _handled As New HashSet(Of Form)
    Private WithEvents _watch As New Timer With {.Interval = 50}

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Root, "data"))
        File.WriteAllLines(Path.Combine(Root, "tnsnames.ora"), {"REPO", "DEV", "TEST", "PROD"}.Select(Function(n) n & " = (DESCRIPTION=(ADDRESS=(PROTOCOL=TCP)(HOST=localhost)(PORT=1521))(CONNECT_DATA=(SERVICE_NAME=" & n & ")))"))
        Environment.SetEnvironmentVariable("ORACLE_STANDIN_DATA", Path.Combine(Root, "data"))
        Environment.SetEnvironmentVariable("TNS_ADMIN", Root)
        ' A first run: no user settings and no registry keys of the program.
        Global.Deployment.SettingsAccess.Settings.Reset()
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\Miveto", False)
        OnDialog(Of DeployManagerNewRepo)(Sub(d)
                                               d.txDataSource.Text = "REPO"
                                               d.txUserName.Text = "DBMAN"
                                               d.txPassword.Text = "dbman"
                                               d.btCreateRepository.PerformClick()
                                               d.btSave.PerformClick()
                                           End Sub)
        _watch.Start()
    End Sub

    ''' <summary>Runs the action on each form of type T when it shows, e.g. to fill and close a dialog.</summary>
    Public Sub OnDialog(Of T As Form)(ByVal action As Action(Of T))
        _dialogs(GetType(T)) = Sub(f) action(CType(f, T))
    End Sub

    ''' <summary>Starts the program as its start-up does and waits until the project has loaded.</summary>
    Public Function StartProgram() As Form1
        Dim main As Form1 = Global.DeployManager.My.MyProject.Forms.Form1
        main.Show()
        WaitFor(Function() Not main.loadRunWorker.IsBusy AndAlso Not main.loadRunWorkerObjectsComparison.IsBusy AndAlso Not main.loadRunSplash.IsBusy)
        Return main
    End Function

    ''' <summary>Starts the program a second time, as the next run of a user does, on the same repository and settings.</summary>
    Public Function StartProgramAgain() As Form1
        Global.DeployManager.My.MyProject.Forms.Form1 = Nothing
        Return StartProgram()
    End Function

    ''' <summary>Clicks the control and waits until the project data and the comparison it starts have loaded.</summary>
    Public Sub ClickAndLoad(ByVal main As Form1, ByVal control As Control)
        Click(control)
        WaitForLoad(main)
    End Sub

    Public Sub WaitForLoad(ByVal main As Form1)
        WaitFor(Function() Not main.loadRunWorker.IsBusy AndAlso Not main.loadRunWorkerObjectsComparison.IsBusy)
    End Sub

    ''' <summary>Pumps the message loop until the condition holds (at most 60 seconds).</summary>
    Public Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim until As DateTime = DateTime.Now.AddSeconds(60)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop Until condition() OrElse DateTime.Now > until
        Application.DoEvents()
    End Sub

    ''' <summary>Raises a control's event through its protected On... method, as a click of the user does.</summary>
    Public Shared Sub Raise(ByVal control As Object, ByVal onMethod As String, ByVal e As EventArgs)
        control.GetType().GetMethod(onMethod, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, {e})
    End Sub

    ''' <summary>Raises a control's Click as a mouse click does (PictureBoxes have no PerformClick).</summary>
    Public Shared Sub Click(ByVal control As Control)
        Raise(control, "OnClick", EventArgs.Empty)
    End Sub

    Public Shared Sub DoubleClickCell(ByVal grid As DataGridView, ByVal column As String, ByVal row As Integer)
        Raise(grid, "OnCellMouseDoubleClick", New DataGridViewCellMouseEventArgs(grid.Columns(column).Index, row, 0, 0, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)))
    End Sub

    Public Function Query(ByVal connection As String, ByVal sql As String, ParamArray values() As Object) As DataTable
        Using con As New OracleConnection(connection), cmd As New OracleCommand(sql, con), adapter As New OracleDataAdapter(cmd)
            For Each v In values
                cmd.Parameters.Add(New OracleParameter With {.Value = v})
            Next
            Dim table As New DataTable
            adapter.Fill(table)
            Return table
        End Using
    End Function

    ''' <summary>Adds an environment of the default project (type 1 DEV, 2 TEST, 3 PROD) on the stand-in database of that name.</summary>
    Public Sub AddEnvironment(ByVal id As Integer, ByVal name As String, ByVal type As Integer, Optional ByVal projectId As Integer = 1)
        Query(RepoConnection, "INSERT INTO DBMAN_ENVIRONMENTS (ENVIRONMENT_ID, ENVIRONMENT_NAME, ENVIRONMENT_CONNECTION_STRING, ENVIRONMENT_USER, ENVIRONMENT_PASSWORD, IS_ACTIVE, PROJECT_ID, ENVIRONMENT_TYPE, SCHEMA_NAME) VALUES (:1, :2, :3, 'APP', :4, 1, :5, :6, 'APP')",
              id, name, "Data Source=" & name, New Encrypt().encrypt("app"), projectId, type)
    End Sub

    Private Sub Watch(sender As Object, e As EventArgs) Handles _watch.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Visible OrElse _handled.Contains(f) Then Continue For
            Dim field As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
            If field IsNot Nothing Then
                _handled.Add(f)
                Messages.Add(CStr(field.GetValue(f)))
                f.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), FirstButton(f))
            ElseIf _dialogs.ContainsKey(f.GetType()) Then
                _handled.Add(f)
                ' The program reuses some dialogs: one that hides is handled again when it shows again.
                AddHandler f.VisibleChanged, Sub() If Not f.Visible Then _handled.Remove(f)
                ' Run from the message loop, not from the tick, so the timer still ticks during its message boxes.
                Dim action = _dialogs(f.GetType())
                f.BeginInvoke(Sub() action(f))
            End If
        Next
    End Sub

    Private Shared Function FirstButton(ByVal box As Form) As DialogResult
        Dim buttons = CType(box.GetType().GetField("msgbox_buttons", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box), MessageBoxButtons)
        Return If(buttons = MessageBoxButtons.YesNo OrElse buttons = MessageBoxButtons.YesNoCancel, DialogResult.Yes, DialogResult.OK)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _watch.Stop()
        Global.DeployManager.My.MyProject.Forms.Form1 = Nothing
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
    End Sub
End Class
