' Switches the form between a deployment view and a procedure-tester view, and loads the test
' configurations and argument definitions for the selected environment from Oracle into a
' two-table DataSet. Two OracleDataAdapters get insert, update and delete commands, so that a
' later Update call on them can write grid edits back. The adapters, the DataSet and the grids are
' form-level state. A DataRelation on TEST_ID links the tables, and chained BindingSources make
' the argument grid follow the selected test. A second handler opens the script-work dialog for
' the selected project.
Imports System
Imports System.Text
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Oracle.ManagedDataAccess.Client

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A single font instance is created once for the form and shared by both test grids.
    ''' </summary>
    Private ReadOnly _testGridFont As New Font("Arial", 8, FontStyle.Regular)

    ''' <summary>
    ''' CheckedChanged fires when the radio button is checked and again when it is unchecked, so
    ''' both branches below run on view switches.
    ''' </summary>
    Private Sub RefreshTests(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbProcedureTester.CheckedChanged


        ' Only a flag value of exactly 1 enables the tester view. Any other value falls through to
        ' the privilege branch.
        If _isTester = 1 Then

            Try

                If rbProcedureTester.Checked = True Then
                    Call CheckLicense()
                    GroupBoxDatabase.Visible = True
                    GroupBoxDeployScripts.Visible = False
                    TreeViewDatabase.Visible = False
                    targetPanel.Visible = False
                    testPanel.Visible = True
                    ' While a test run is busy, the panel is shown, but the dataset, adapters and
                    ' grids are left as they are. The cancel button and progress state are not
                    ' reset either.
                    If testRunWorker.IsBusy = True Then
                        Exit Sub
                    End If
                    btTestExecutionCancel.Visible = False
                    btTestExecutionCancel.Enabled = True
                    ProgressBar1.Enabled = False
                    txTestResultProgressBar.Text = "Ready"


                    ' The DataSet is rebuilt on every refresh. Filling the old one would merge
                    ' rows into the existing tables. Adding the "TestID" relation a second time
                    ' would also fail on the duplicate name.
                    _testDataSet.Dispose()
                    _testDataSet = New DataSet()

                    ' The connection is never opened explicitly. Fill opens a closed connection
                    ' and closes it again, and the adapters' Update calls do the same.
                    Dim OradbConnection As OracleConnection = New OracleConnection()
                    OradbConnection.ConnectionString = conConnectionString
                    Dim selectCommand As New OracleCommand
                    selectCommand.Connection = OradbConnection
                    selectCommand.CommandType = CommandType.Text
                    ' When the status text is longer than 3 characters, ROWNUM < 20 limits the
                    ' load to at most 19 test rows. Otherwise every test of the environment is
                    ' loaded.
                    selectCommand.CommandText = "select * FROM DBMAN_PROC_TEST_CONFIG c WHERE c.ENVIRONMENT_ID = :ENVIRONMENT_ID " & IIf(Len(TextBlockStatus.Text) > 3, " AND ROWNUM < 20", "")
                    ' Integer.Parse throws if no environment is selected or its value is not
                    ' numeric. The Catch below reports that as a refresh error.
                    selectCommand.Parameters.Add("ENVIRONMENT_ID", OracleDbType.Int16).Value = Integer.Parse(CStr(cbDeployManagerSourceDatabaseEnvironment.SelectedValue))

                    _testConfigAdapter = New OracleDataAdapter(selectCommand)


                    ' BindByName is needed because ODP.NET binds positionally by default, and this
                    ' SQL uses the placeholders in a different order from the Parameters
                    ' collection. The fourth argument of each Add maps a DataRow column to its
                    ' parameter.
                    _testConfigAdapter.UpdateCommand = New OracleCommand("update DBMAN_PROC_TEST_CONFIG Set ENVIRONMENT_ID=:ENVIRONMENT_ID, OWNER=:OWNER, OBJECT_NAME=:OBJECT_NAME, PACKAGE_NAME=:PACKAGE_NAME, PERC_OF_TEST_ARGS=:PERC_OF_TEST_ARGS, OUT_STATUS_ARGUMENT=:OUT_STATUS_ARGUMENT, OUT_CURSOR_ARGUMENT=:OUT_CURSOR_ARGUMENT, OUT_CURSOR2_ARGUMENT=:OUT_CURSOR2_ARGUMENT, ABORT_TEST_AFTER_SEC=:ABORT_TEST_AFTER_SEC, NUM_OF_EXECUTION_RUNS=:NUM_OF_EXECUTION_RUNS, TEST_DESCRIPTION=:TEST_DESCRIPTION where TEST_ID=:TEST_ID", OradbConnection)
                    _testConfigAdapter.UpdateCommand.BindByName = True
                    _testConfigAdapter.UpdateCommand.Parameters.Add("ENVIRONMENT_ID", OracleDbType.Int16, 4, "ENVIRONMENT_ID")
                    _testConfigAdapter.UpdateCommand.Parameters.Add("OWNER", OracleDbType.Varchar2, 50, "OWNER")
                    _testConfigAdapter.UpdateCommand.Parameters.Add("OBJECT_NAME", OracleDbType.Varchar2, 50, "OBJECT_NAME")
                    _testConfigAdapter.UpdateCommand.Parameters.Add("PACKAGE_NAME", OracleDbType.Varchar2, 250, "PACKAGE_NAME")
                    _testConfigAdapter.UpdateCommand.Parameters.Add("PERC_OF_TEST_ARGS", OracleDbType.Int64, 5, "PERC_OF_TEST_ARGS")
                    _testConfigAdapter.UpdateCommand.Parameters.Add("OUT_STATUS_ARGUMENT", OracleDbType.Varchar2, 30, "OUT_STATUS_ARGUMENT")
                    _testConfigAdapter.UpdateCommand.Parameters.Add("OUT_CURSOR_ARGUMENT", OracleDbType.Varchar2, 30, "OUT_CURSOR_ARGUMENT")
                    _testConfigAdapter.UpdateCommand.Parameters.Add("OUT_CURSOR2_ARGUMENT", OracleDbType.Varchar2, 30, "OUT_CURSOR2_ARGUMENT")
                    _testConfigAdapter.UpdateCommand.Parameters.Add("ABORT_TEST_AFTER_SEC", OracleDbType.Int16, 4, "ABORT_TEST_AFTER_SEC")
                    _testConfigAdapter.UpdateCommand.Parameters.Add("NUM_OF_EXECUTION_RUNS", OracleDbType.Int16, 4, "NUM_OF_EXECUTION_RUNS")
                    _testConfigAdapter.UpdateCommand.Parameters.Add("TEST_DESCRIPTION", OracleDbType.Varchar2, 100, "TEST_DESCRIPTION")
                    _testConfigAdapter.UpdateCommand.Parameters.Add("TEST_ID", OracleDbType.Int64, 15, "TEST_ID")

                    ' Deletes are keyed only on TEST_ID, so a deleted grid row removes exactly one
                    ' configuration row.
                    _testConfigAdapter.DeleteCommand = New OracleCommand("delete from DBMAN_PROC_TEST_CONFIG where TEST_ID = :TEST_ID", OradbConnection)
                    _testConfigAdapter.DeleteCommand.BindByName = True
                    _testConfigAdapter.DeleteCommand.Parameters.Add("TEST_ID", OracleDbType.Int64, 15, "TEST_ID")


                    ' TEST_ID is taken from the sequence and has no parameter. A newly inserted
                    ' row therefore keeps its local TEST_ID in the DataSet until the next refresh
                    ' reloads it.
                    _testConfigAdapter.InsertCommand = New OracleCommand("insert into DBMAN_PROC_TEST_CONFIG (TEST_ID,TEST_DESCRIPTION,ENVIRONMENT_ID,OWNER, OBJECT_NAME, PACKAGE_NAME, PERC_OF_TEST_ARGS, NUM_OF_EXECUTION_RUNS, ABORT_TEST_AFTER_SEC, OUT_STATUS_ARGUMENT, OUT_CURSOR_ARGUMENT, OUT_CURSOR2_ARGUMENT) values (SEQ_DBMAN_PROC_TEST_CONFIG.NEXTVAL,:TEST_DESCRIPTION,:ENVIRONMENT_ID,:OWNER, :OBJECT_NAME, :PACKAGE_NAME, :PERC_OF_TEST_ARGS, :NUM_OF_EXECUTION_RUNS, :ABORT_TEST_AFTER_SEC, :OUT_STATUS_ARGUMENT, :OUT_CURSOR_ARGUMENT, :OUT_CURSOR2_ARGUMENT)", OradbConnection)
                    _testConfigAdapter.InsertCommand.BindByName = True
                    _testConfigAdapter.InsertCommand.Parameters.Add("TEST_DESCRIPTION", OracleDbType.Varchar2, 100, "TEST_DESCRIPTION")
                    ' ENVIRONMENT_ID has no source column. Every inserted test gets the
                    ' environment that was selected when this refresh ran, even if the combo
                    ' changes later.
                    _testConfigAdapter.InsertCommand.Parameters.Add("ENVIRONMENT_ID", OracleDbType.Int16, 4)
                    _testConfigAdapter.InsertCommand.Parameters("ENVIRONMENT_ID").Value = Integer.Parse(CStr(cbDeployManagerSourceDatabaseEnvironment.SelectedValue))
                    _testConfigAdapter.InsertCommand.Parameters.Add("OWNER", OracleDbType.Varchar2, 50, "OWNER")
                    _testConfigAdapter.InsertCommand.Parameters.Add("OBJECT_NAME", OracleDbType.Varchar2, 50, "OBJECT_NAME")
                    _testConfigAdapter.InsertCommand.Parameters.Add("PACKAGE_NAME", OracleDbType.Varchar2, 250, "PACKAGE_NAME")
                    _testConfigAdapter.InsertCommand.Parameters.Add("PERC_OF_TEST_ARGS", OracleDbType.Int16, 5, "PERC_OF_TEST_ARGS")
                    _testConfigAdapter.InsertCommand.Parameters.Add("OUT_STATUS_ARGUMENT", OracleDbType.Varchar2, 30, "OUT_STATUS_ARGUMENT")
                    _testConfigAdapter.InsertCommand.Parameters.Add("OUT_CURSOR_ARGUMENT", OracleDbType.Varchar2, 30, "OUT_CURSOR_ARGUMENT")
                    _testConfigAdapter.InsertCommand.Parameters.Add("OUT_CURSOR2_ARGUMENT", OracleDbType.Varchar2, 30, "OUT_CURSOR2_ARGUMENT")
                    _testConfigAdapter.InsertCommand.Parameters.Add("ABORT_TEST_AFTER_SEC", OracleDbType.Int16, 4, "ABORT_TEST_AFTER_SEC")
                    _testConfigAdapter.InsertCommand.Parameters.Add("NUM_OF_EXECUTION_RUNS", OracleDbType.Int16, 4, "NUM_OF_EXECUTION_RUNS")
                    _testConfigAdapter.Fill(_testDataSet, "Table1")

                    Dim argDefinitionSelectCommand As New OracleCommand
                    argDefinitionSelectCommand.Connection = OradbConnection
                    argDefinitionSelectCommand.CommandType = CommandType.Text
                    ' The analytic MAX shares one QUERY_VALUE across every argument of a test that
                    ' has the same GROUP_ID. Arguments without a group are partitioned by their
                    ' negated position, so each keeps its own value. Example: positions 1 and 2 in
                    ' group 5, with a query only on position 1, both show that query. Rows are
                    ' ordered by TEST_ID, then POSITION.
                    argDefinitionSelectCommand.CommandText = "select d.TEST_ID, d.ARGUMENT_NAME, d.POSITION, d.DATA_TYPE, d.IN_OUT, d.IS_REQUIRED, d.DEFAULT_VALUE, d.GROUP_ID, MAX(d.QUERY_VALUE) OVER (partition by d.TEST_ID, NVL(d.GROUP_ID,d.POSITION*(-1))) as QUERY_VALUE" +
                    " FROM DBMAN_PROC_ARG_DEFINITION d inner join DBMAN_PROC_TEST_CONFIG c on c.TEST_ID = d.TEST_ID and c.ENVIRONMENT_ID =:ENVIRONMENT_ID ORDER BY 1,3"
                    argDefinitionSelectCommand.Parameters.Add("ENVIRONMENT_ID", OracleDbType.Int16).Value = Integer.Parse(CStr(cbDeployManagerSourceDatabaseEnvironment.SelectedValue))

                    _argDefinitionAdapter = New OracleDataAdapter(argDefinitionSelectCommand)


                    ' The MERGE upserts by TEST_ID and POSITION. A row with a null ARGUMENT_NAME
                    ' or POSITION never matches, so it goes to the insert branch. Because
                    ' QUERY_VALUE is loaded as the group maximum, saving a modified grouped row
                    ' writes that group value into the row.
                    _argDefinitionAdapter.UpdateCommand = New OracleCommand("MERGE INTO DBMAN_PROC_ARG_DEFINITION e USING (SELECT :TEST_ID AS TEST_ID, :ARGUMENT_NAME AS ARGUMENT_NAME, :POSITION AS POSITION, :DATA_TYPE AS DATA_TYPE, :IN_OUT AS IN_OUT, :IS_REQUIRED AS IS_REQUIRED, :DEFAULT_VALUE AS DEFAULT_VALUE, :GROUP_ID AS GROUP_ID, :QUERY_VALUE as QUERY_VALUE FROM dual )rs " & Chr(13) & Chr(10) & "ON (rs.TEST_ID = e.TEST_ID AND e.POSITION = rs.POSITION and rs.ARGUMENT_NAME is not null and rs.POSITION is not null)" & Chr(13) & Chr(10) & "WHEN MATCHED THEN UPDATE SET e.ARGUMENT_NAME = rs.ARGUMENT_NAME,e.DATA_TYPE = rs.DATA_TYPE,e.IN_OUT=rs.IN_OUT,e.IS_REQUIRED=rs.IS_REQUIRED,e.DEFAULT_VALUE=rs.DEFAULT_VALUE,e.GROUP_ID=rs.GROUP_ID,e.QUERY_VALUE=rs.QUERY_VALUE" & Chr(13) & Chr(10) & "WHEN NOT MATCHED THEN INSERT (TEST_ID, ARGUMENT_NAME, POSITION, DATA_TYPE, IN_OUT, IS_REQUIRED, DEFAULT_VALUE, GROUP_ID, QUERY_VALUE) " & Chr(13) & Chr(10) & "VALUES (rs.TEST_ID, rs.ARGUMENT_NAME, rs.POSITION, rs.DATA_TYPE, rs.IN_OUT, rs.IS_REQUIRED, rs.DEFAULT_VALUE, rs.GROUP_ID, rs.QUERY_VALUE)", OradbConnection)
                    _argDefinitionAdapter.UpdateCommand.BindByName = True
                    _argDefinitionAdapter.UpdateCommand.Parameters.Add("TEST_ID", OracleDbType.Int64, 15, "TEST_ID")
                    _argDefinitionAdapter.UpdateCommand.Parameters.Add("ARGUMENT_NAME", OracleDbType.Varchar2, 50, "ARGUMENT_NAME")
                    ' POSITION is bound as text of up to 3 characters and is compared with the
                    ' stored column inside the MERGE.
                    _argDefinitionAdapter.UpdateCommand.Parameters.Add("POSITION", OracleDbType.Varchar2, 3, "POSITION")
                    _argDefinitionAdapter.UpdateCommand.Parameters.Add("DATA_TYPE", OracleDbType.Varchar2, 50, "DATA_TYPE")
                    _argDefinitionAdapter.UpdateCommand.Parameters.Add("IN_OUT", OracleDbType.Varchar2, 3, "IN_OUT")
                    _argDefinitionAdapter.UpdateCommand.Parameters.Add("IS_REQUIRED", OracleDbType.Varchar2, 1, "IS_REQUIRED")
                    _argDefinitionAdapter.UpdateCommand.Parameters.Add("DEFAULT_VALUE", OracleDbType.Varchar2, 500, "DEFAULT_VALUE")
                    _argDefinitionAdapter.UpdateCommand.Parameters.Add("GROUP_ID", OracleDbType.Varchar2, 2, "GROUP_ID")
                    _argDefinitionAdapter.UpdateCommand.Parameters.Add("QUERY_VALUE", OracleDbType.Varchar2, 4000, "QUERY_VALUE")

                    ' Added and modified rows both run the same MERGE. A new row whose test and
                    ' position already exist updates the existing definition instead of failing.
                    _argDefinitionAdapter.InsertCommand = _argDefinitionAdapter.UpdateCommand

                    ' Unlike the MERGE, deletes match on TEST_ID and ARGUMENT_NAME, not on
                    ' position.
                    _argDefinitionAdapter.DeleteCommand = New OracleCommand("delete from DBMAN_PROC_ARG_DEFINITION where TEST_ID = :TEST_ID and ARGUMENT_NAME = :ARGUMENT_NAME", OradbConnection)
                    _argDefinitionAdapter.DeleteCommand.BindByName = True
                    _argDefinitionAdapter.DeleteCommand.Parameters.Add("TEST_ID", OracleDbType.Int64, 15, "TEST_ID")
                    _argDefinitionAdapter.DeleteCommand.Parameters.Add("ARGUMENT_NAME", OracleDbType.Varchar2, 50, "ARGUMENT_NAME")
                    _argDefinitionAdapter.Fill(_testDataSet, "Table2")


                    ' Adding the relation also adds constraints by default, so every TEST_ID in
                    ' Table2 must exist in Table1. Arguments of tests that the row limit left out
                    ' of Table1 are removed from Table2 (not deleted, so the database keeps them).
                    For Each arg As DataRow In _testDataSet.Tables("Table2").Select().Where(Function(a) Not _testDataSet.Tables("Table1").Rows.Cast(Of DataRow).Any(Function(t) t("TEST_ID") = a("TEST_ID")))
                        ' Select() returns an array, so removing rows from the table while
                        ' iterating does not disturb the enumeration.
                        _testDataSet.Tables("Table2").Rows.Remove(arg)
                    Next
                    Dim cParent As DataColumn = _testDataSet.Tables("Table1").Columns("TEST_ID")
                    Dim cChild As DataColumn = _testDataSet.Tables("Table2").Columns("TEST_ID")
                    ' With default constraints, deleting a test row in the DataSet cascades to its
                    ' argument rows. Those rows are then marked deleted for the argument adapter
                    ' as well.
                    _testDataSet.Relations.Add(New DataRelation("TestID", cParent, cChild))

                    Dim parentBindingSource As New BindingSource
                    Dim childBindingSource As New BindingSource
                    'BIND THE FIRST GRID TO THE TABLE DBMAN_PROC_TEST_CONFIG
                    parentBindingSource.DataSource = _testDataSet
                    parentBindingSource.DataMember = "Table1"

                    'BIND THE SECOND GRID TO THE RELATION 'TestID'
                    childBindingSource.DataSource = parentBindingSource
                    ' Binding the child source to the parent source through the relation name
                    ' limits the argument grid to the rows of the current test. Rows added there
                    ' get the current TEST_ID.
                    childBindingSource.DataMember = "TestID" 'name of the DataRelation object

                    'ASSOCIate the main data grid with datasource parentBindingSource
                    sDataGridTestConfig.DataSource = parentBindingSource

                    'ASSOCIate the child data grid with datasource relationship childBindingSource
                    sDataGridTestConfigChild.DataSource = childBindingSource

                    sDataGridTestConfig.Font = _testGridFont
                    sDataGridTestConfigChild.Font = _testGridFont

                    sDataGridTestConfig.RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
                    sDataGridTestConfig.AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.FloralWhite

                    sDataGridTestConfigChild.RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
                    sDataGridTestConfigChild.AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.FloralWhite

                    ' The highest TEST_ID, which is the most recent value taken from the sequence,
                    ' is listed first.
                    sDataGridTestConfig.Sort(sDataGridTestConfig.Columns("TEST_ID"), System.ComponentModel.ListSortDirection.Descending)

                    OradbConnection.Close()

                    ' TEST_ID is read-only because inserts take it from the sequence and updates
                    ' and deletes use it as the key.
                    sDataGridTestConfig.Columns("TEST_ID").ReadOnly = True
                    sDataGridTestConfig.Columns("TEST_ID").HeaderText = "Id"
                    ' ENVIRONMENT_ID is hidden because inserts bind it from the environment combo
                    ' and not from the grid.
                    sDataGridTestConfig.Columns("ENVIRONMENT_ID").Visible = False
                    sDataGridTestConfig.Columns("TEST_DESCRIPTION").HeaderText = "Description"
                    sDataGridTestConfig.Columns("OWNER").HeaderText = "Owner"
                    sDataGridTestConfig.Columns("OBJECT_NAME").HeaderText = "Procedure"
                    sDataGridTestConfig.Columns("PACKAGE_NAME").HeaderText = "Package"
                    sDataGridTestConfig.Columns("PERC_OF_TEST_ARGS").HeaderText = "% of Args For Test"
                    sDataGridTestConfig.Columns("NUM_OF_EXECUTION_RUNS").HeaderText = "# of Exec Runs"
                    sDataGridTestConfig.Columns("ABORT_TEST_AFTER_SEC").HeaderText = "Abort after Seconds"
                    sDataGridTestConfig.Columns("OUT_STATUS_ARGUMENT").HeaderText = "Out Status Arg"
                    sDataGridTestConfig.Columns("OUT_CURSOR_ARGUMENT").HeaderText = "Out Cursor Arg"
                    sDataGridTestConfig.Columns("OUT_CURSOR2_ARGUMENT").HeaderText = "Out Cursor Arg (2)"
                    ' OVERLOAD is a column of the configuration table that the `select *` query
                    ' returns. It is not written by the insert or update commands above.
                    sDataGridTestConfig.Columns("OVERLOAD").HeaderText = "Overload"
                    sDataGridTestConfig.ScrollBars = ScrollBars.Both
                    ' DBNull cells show as blank instead of the grid's default null text.
                    sDataGridTestConfig.DefaultCellStyle.NullValue = ""

                    ' The argument grid hides TEST_ID because the relation supplies it from the
                    ' selected test.
                    sDataGridTestConfigChild.Columns("TEST_ID").Visible = False
                    sDataGridTestConfigChild.Columns("ARGUMENT_NAME").HeaderText = "Argument"
                    sDataGridTestConfigChild.Columns("POSITION").HeaderText = "Position"
                    sDataGridTestConfigChild.Columns("DATA_TYPE").HeaderText = "Data Type"
                    sDataGridTestConfigChild.Columns("IN_OUT").HeaderText = "In / Out"
                    sDataGridTestConfigChild.Columns("IS_REQUIRED").HeaderText = "Required 1 / 0?"
                    sDataGridTestConfigChild.Columns("DEFAULT_VALUE").HeaderText = "Default Value"
                    sDataGridTestConfigChild.Columns("GROUP_ID").HeaderText = "Argument Group #"
                    sDataGridTestConfigChild.Columns("QUERY_VALUE").HeaderText = "Select Query to Fetch Arg Value"
                    ' Wrapping lets long fetch queries be read inside the cell.
                    sDataGridTestConfigChild.Columns("QUERY_VALUE").DefaultCellStyle.WrapMode = DataGridViewTriState.True
                    sDataGridTestConfigChild.ScrollBars = ScrollBars.Both
                    sDataGridTestConfigChild.DefaultCellStyle.NullValue = ""
                Else
                    ' Unchecking the tester button restores the deployment layout without touching
                    ' the loaded test data.
                    GroupBoxDatabase.Visible = False
                    GroupBoxDeployScripts.Visible = True
                    targetPanel.Visible = True
                    testPanel.Visible = False
                End If
            Catch ex As Exception
                ' Any failure in the load, such as a missing environment, a database error or a
                ' missing column name, is shown here, and the grids may be left partly configured.
                MsgBox("Error while refreshing tests: " + ex.Message, MsgBoxStyle.Critical, Text)
            End Try

        ElseIf rbProcedureTester.Checked Then
            ' This branch is reached only when the user lacks the tester flag and the button has
            ' just been checked.
            MsgBox("You don't have privilege to use this module", MsgBoxStyle.Information)
            ' Clicking rbDatabase unchecks rbProcedureTester, which raises this handler again. Unchecked,
            ' it shows nothing.
            rbDatabase.PerformClick()
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Loads script details with id 0 for the selected project, then shows the dialog modally. If
    ''' no project is selected, a message asks for one instead.
    ''' </summary>
    Private Sub OpenScriptWorkDialog(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewScriptWork.Click
        If IsNothing(cbDeployManagerProject.SelectedValue) Then
            MsgBox("Please select a project first.", MsgBoxStyle.Information, Me.Text)
            Exit Sub
        End If
        ' The project value is parsed as an integer. This handler has no Try, so a non-numeric
        ' value raises an exception from the click.
        Call LoadScriptDetails(0, Integer.Parse(CStr(cbDeployManagerProject.SelectedValue)), 0)
        ' ShowDialog blocks until the dialog closes. The form-level dialog instance is reused on
        ' every click.
        _scriptWorkForm.ShowDialog()
    End Sub


End Class
