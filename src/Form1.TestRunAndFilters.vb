' Runs and monitors procedure tests, edits test configuration and the scripts grid, and builds the
' cross-environment object comparison for Form1. A test run is started on testRunWorker, which
' reports "x/y" progress strings that are plotted on a fresh progress form, and its completion
' handler resets the controls. Test settings live in _testDataSet: Table1 is written by
' _testConfigAdapter and Table2 by _argDefinitionAdapter, both over the shared
' _databaseConnection, which is opened only when closed. LoadTestParameters rebuilds Table2 for
' the selected test from Oracle's argument dictionary and then triggers SaveTestConfig through its
' button. The comparison view turns per-environment object rows into one row per object.
Imports System.ComponentModel
Imports System.Globalization
Imports Oracle.ManagedDataAccess.Client
Imports ScintillaNET
Imports System.Threading
Imports System.Text.RegularExpressions
Imports System.Windows.Forms.DataVisualization.Charting

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Prepares the cancel button and progress bar, opens a new progress window and starts the test
    ''' worker, whose progress and completion events are handled below.
    ''' </summary>
    Private Sub StartTestRun(ByVal sender As Object, ByVal e As System.EventArgs) Handles btProcTesterExecuteTest.Click

        ' RunWorkerAsync throws if the worker is already running, so a click during a run is ignored.
        If testRunWorker.IsBusy Then Exit Sub
        btTestExecutionCancel.Visible = True
        btTestExecutionCancel.Enabled = True
        ProgressBar1.Enabled = True

        ' The progress form has to exist before the worker starts, because UpdateTestProgress
        ' writes to it on every report.
        _testProgressForm = New DeployManagerTestProgressResults
        _testProgressForm.Show()
        testRunWorker.RunWorkerAsync()

    End Sub

    ''' <summary>
    ''' Handles each progress report from the test worker. UserState must be a string with at least
    ''' two "/"-separated parts, run id then duration. For "7/1,25", X is "7" and Y is "1.25",
    ''' because a decimal comma is turned into a dot before the point is added. A state without a
    ''' "/" makes dataLine(1) throw.
    ''' </summary>
    Private Sub UpdateTestProgress(sender As Object, e As ProgressChangedEventArgs) Handles testRunWorker.ProgressChanged

        ProgressBar1.Value = e.ProgressPercentage
        ProgressBar1.Refresh()

        _testProgressForm.pbTestResults.Value = e.ProgressPercentage

        ' The series binding and type are set again on every report. Setting them repeatedly gives
        ' the same result, so the order of reports does not matter.
        _testProgressForm.Chart1.Series(0).XValueMember = "RUN_ID"
        _testProgressForm.Chart1.Series(0).YValueMembers = "DURATION"
        _testProgressForm.Chart1.ChartAreas(0).AxisY.IntervalAutoMode = CType(-1, IntervalAutoMode)
        _testProgressForm.Chart1.Series(0).ChartType = SeriesChartType.Line
        _testProgressForm.Chart1.Series(0).YValueType = ChartValueType.Double

        Dim dataLine As String() = Regex.Split(e.UserState, "/")
        _testProgressForm.Chart1.Series(0).Points.AddXY(dataLine(0), dataLine(1).Replace(",", "."))
        _testProgressForm.Chart1.DataBind()

    End Sub

    ''' <summary>
    ''' CancelAsync only asks for cancellation. The worker's own loop has to notice it and end, and
    ''' OnTestRunCompleted then sees e.Cancelled. The button stays disabled until that completion
    ''' handler enables it again, so repeated cancel requests are not sent.
    ''' </summary>
    Private Sub CancelTestRun(sender As Object, e As System.EventArgs) Handles btTestExecutionCancel.Click
        btTestExecutionCancel.Enabled = False
        testRunWorker.CancelAsync()
        testRunWorker.Dispose()
    End Sub

    ''' <summary>
    ''' Defines the scripts grid columns, bound by DataPropertyName to same-named data columns. The
    ''' ColumnCount check means the columns are built only on the first call. Later calls only
    ''' reapply the font and the cell formats, so visibility chosen at build time is not
    ''' recalculated.
    ''' </summary>
    Private Sub ConfigureScriptsGrid()

        If DataGridViewScripts.ColumnCount = 0 Then

            ' Hides the empty new-row line, because rows come only from the bound data.
            DataGridViewScripts.AllowUserToAddRows = False
            DataGridViewScripts.ScrollBars = ScrollBars.Both

            Dim textColumn As New DataGridViewTextBoxColumn
            textColumn.Name = "WORK_ID"
            textColumn.HeaderText = "Id"
            textColumn.DataPropertyName = "WORK_ID"
            textColumn.Visible = False
            textColumn.ReadOnly = True
            DataGridViewScripts.Columns.Add(textColumn)

            textColumn = New DataGridViewTextBoxColumn
            textColumn.Name = "CONTRIBUTOR_INITIALS"
            textColumn.HeaderText = "User"
            textColumn.DataPropertyName = "CONTRIBUTOR_INITIALS"
            textColumn.Visible = True
            textColumn.ReadOnly = True
            textColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
            DataGridViewScripts.Columns.Add(textColumn)

            textColumn = New DataGridViewTextBoxColumn
            textColumn.Name = "CONTRIBUTOR_ID"
            textColumn.HeaderText = "UserID"
            textColumn.DataPropertyName = "CONTRIBUTOR_ID"
            textColumn.Visible = False
            textColumn.ReadOnly = True
            DataGridViewScripts.Columns.Add(textColumn)

            textColumn = New DataGridViewTextBoxColumn
            textColumn.Name = "IS_ACTIVE"
            textColumn.HeaderText = "Active"
            textColumn.DataPropertyName = "IS_ACTIVE"
            textColumn.Visible = False
            textColumn.ReadOnly = True
            DataGridViewScripts.Columns.Add(textColumn)

            textColumn = New DataGridViewTextBoxColumn
            textColumn.Name = "WORK_TYPE_ID"
            textColumn.HeaderText = "WorkTypeID"
            textColumn.DataPropertyName = "WORK_TYPE_ID"
            textColumn.Visible = False
            textColumn.ReadOnly = True
            DataGridViewScripts.Columns.Add(textColumn)

            Dim imageColumn As New DataGridViewImageColumn
            imageColumn.DataPropertyName = "WORK_TYPE_IMAGE_DATA"
            imageColumn.Visible = True
            imageColumn.ReadOnly = True
            imageColumn.HeaderText = "Type"
            imageColumn.Name = "WORK_TYPE_IMAGE_DATA"
            imageColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
            DataGridViewScripts.Columns.Add(imageColumn)

            textColumn = New DataGridViewTextBoxColumn
            textColumn.Name = "PROJECT_MODULE_ID"
            textColumn.HeaderText = "ProjectModuleID"
            textColumn.DataPropertyName = "PROJECT_MODULE_ID"
            textColumn.Visible = False
            textColumn.ReadOnly = True
            DataGridViewScripts.Columns.Add(textColumn)

            textColumn = New DataGridViewTextBoxColumn
            textColumn.Name = "MODULE"
            textColumn.HeaderText = "Module"
            textColumn.DataPropertyName = "MODULE"
            textColumn.Visible = True
            textColumn.ReadOnly = True
            textColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            DataGridViewScripts.Columns.Add(textColumn)

            textColumn = New DataGridViewTextBoxColumn
            textColumn.Name = "DESCRIPTION"
            textColumn.HeaderText = "Description"
            textColumn.DataPropertyName = "DESCRIPTION"
            textColumn.Visible = True
            textColumn.ReadOnly = True
            textColumn.Width = 280
            DataGridViewScripts.Columns.Add(textColumn)

            textColumn = New DataGridViewTextBoxColumn
            textColumn.Name = "PRIORITY"
            textColumn.HeaderText = "Priority"
            textColumn.DataPropertyName = "PRIORITY"
            textColumn.Visible = True
            ' Priority and the progress column below are the only columns that are not read-only,
            ' so they are the only cells a user can edit in this grid.
            textColumn.ReadOnly = False
            textColumn.Width = 50
            DataGridViewScripts.Columns.Add(textColumn)

            Dim percentCompleteColumn As New DataGridViewPercentageColumn.DataGridViewPercentageColumn
            percentCompleteColumn.Name = "PERCENT_COMPLETE"
            percentCompleteColumn.HeaderText = "Progress"
            percentCompleteColumn.DataPropertyName = "PERCENT_COMPLETE"
            percentCompleteColumn.Visible = True
            percentCompleteColumn.ReadOnly = False
            percentCompleteColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
            DataGridViewScripts.Columns.Add(percentCompleteColumn)

            ' Index 10 is the percentage column: WORK_ID is 0 and PERCENT_COMPLETE is the eleventh
            ' column added. Inserting or removing a column above this point moves the index onto a
            ' different column.
            DataGridViewScripts.Columns.Item(10).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            DataGridViewScripts.Columns(10).DefaultCellStyle.Font = New Font(Windows.Forms.Control.DefaultFont, FontStyle.Bold)

            textColumn = New DataGridViewTextBoxColumn
            textColumn.Name = "UPDATED_DATE"
            textColumn.HeaderText = "Last upd.date"
            textColumn.DataPropertyName = "UPDATED_DATE"
            textColumn.Visible = True
            textColumn.ReadOnly = True
            textColumn.Width = 120
            DataGridViewScripts.Columns.Add(textColumn)

            textColumn = New DataGridViewTextBoxColumn
            textColumn.Name = "RELATED_DB_OBJECT"
            textColumn.HeaderText = "RelatedObject"
            textColumn.DataPropertyName = "RELATED_DB_OBJECT"
            textColumn.Visible = False
            textColumn.ReadOnly = True
            textColumn.Width = 6
            DataGridViewScripts.Columns.Add(textColumn)

            textColumn = New DataGridViewTextBoxColumn
            textColumn.Name = "DEPLOY_VERSION_NUMBER"
            textColumn.HeaderText = "Release #"
            textColumn.DataPropertyName = "DEPLOY_VERSION_NUMBER"
            ' The integer result converts to Boolean, so 0 hides the column and 1 shows it. With
            ' status value 1 selected at build time, the release number and the three deploy-date
            ' columns are hidden. Any other value shows them.
            textColumn.Visible = If(filterStatus.SelectedValue = 1, 0, 1)
            textColumn.ReadOnly = True
            DataGridViewScripts.Columns.Add(textColumn)

            textColumn = New DataGridViewTextBoxColumn
            textColumn.Name = "DATE_DEPLOY_DEV"
            textColumn.HeaderText = "DEV deploy date"
            textColumn.DataPropertyName = "DATE_DEPLOY_DEV"
            textColumn.Visible = If(filterStatus.SelectedValue = 1, 0, 1)
            textColumn.ReadOnly = True
            textColumn.Width = 100
            DataGridViewScripts.Columns.Add(textColumn)

            textColumn = New DataGridViewTextBoxColumn
            textColumn.Name = "DATE_DEPLOY_TEST"
            textColumn.HeaderText = "TEST deploy date"
            textColumn.DataPropertyName = "DATE_DEPLOY_TEST"
            textColumn.Visible = If(filterStatus.SelectedValue = 1, 0, 1)
            textColumn.ReadOnly = True
            textColumn.Width = 100
            DataGridViewScripts.Columns.Add(textColumn)

            textColumn = New DataGridViewTextBoxColumn
            textColumn.Name = "DATE_DEPLOY_PROD"
            textColumn.HeaderText = "PROD deploy date"
            textColumn.DataPropertyName = "DATE_DEPLOY_PROD"
            textColumn.Visible = If(filterStatus.SelectedValue = 1, 0, 1)
            textColumn.ReadOnly = True
            textColumn.Width = 100
            DataGridViewScripts.Columns.Add(textColumn)

            textColumn = New DataGridViewTextBoxColumn
            textColumn.Name = "LINK"
            textColumn.HeaderText = "Link"
            textColumn.DataPropertyName = "LINK"
            textColumn.Visible = True
            textColumn.ReadOnly = True
            textColumn.Width = 120
            DataGridViewScripts.Columns.Add(textColumn)

            textColumn = New DataGridViewTextBoxColumn
            textColumn.Name = "ASSOCIATED_SCRIPTS"
            textColumn.HeaderText = "Scripts"
            textColumn.DataPropertyName = "ASSOCIATED_SCRIPTS"
            textColumn.Visible = True
            textColumn.ReadOnly = True
            textColumn.Width = 200
            DataGridViewScripts.Columns.Add(textColumn)

            textColumn = New DataGridViewTextBoxColumn
            textColumn.Name = "PROJECT_ID"
            textColumn.HeaderText = "ProjID"
            textColumn.DataPropertyName = "PROJECT_ID"
            textColumn.Visible = False
            textColumn.ReadOnly = True
            DataGridViewScripts.Columns.Add(textColumn)

        End If

        ' Applied on every call, unlike the column definitions inside the guard.
        DataGridViewScripts.Font = New Font("Arial", 8, FontStyle.Regular)

        With DataGridViewScripts
            .Columns("PRIORITY").DefaultCellStyle.Format = "#"
            .Columns("PRIORITY").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' Escaping "/" as "\/" makes the slash a literal in the .NET format string instead of
            ' the culture's date separator. For example, "dd/MM/yyyy" becomes "dd\/MM\/yyyy" and
            ' then has a space and the time format appended. Setting ValueType to DateTime lets
            ' the format apply to the date values.
            .Columns("UPDATED_DATE").DefaultCellStyle.Format = _dateFormat.Replace("/", "\/") + " " + _timeFormat
            .Columns("UPDATED_DATE").ValueType = GetType(DateTime)
            .Columns("DATE_DEPLOY_DEV").DefaultCellStyle.Format = _dateFormat.Replace("/", "\/") + " " + _timeFormat
            .Columns("DATE_DEPLOY_DEV").ValueType = GetType(DateTime)
            .Columns("DATE_DEPLOY_TEST").DefaultCellStyle.Format = _dateFormat.Replace("/", "\/") + " " + _timeFormat
            .Columns("DATE_DEPLOY_TEST").ValueType = GetType(DateTime)
            .Columns("DATE_DEPLOY_PROD").DefaultCellStyle.Format = _dateFormat.Replace("/", "\/") + " " + _timeFormat
            .Columns("DATE_DEPLOY_PROD").ValueType = GetType(DateTime)
        End With

    End Sub

    ''' <summary>
    ''' When all statuses are selected, the single-status selector is disabled and it is enabled
    ''' again when the box is cleared.
    ''' </summary>
    Private Sub ToggleStatusFilter(ByVal sender As Object, ByVal e As System.EventArgs) Handles filterStatusesAllchk.CheckedChanged
        If filterStatusesAllchk.Checked = True Then
            filterStatus.Enabled = False
        Else
            filterStatus.Enabled = True
        End If
    End Sub

    Private Sub SaveTestConfig(sender As System.Object, e As System.EventArgs) Handles SaveTestChanges.Click

        ' Column 0 of the current row holds the test id. No current cell (an empty grid) or an
        ' empty id means there is nothing to save against.
        If Not IsNothing(sDataGridTestConfig.CurrentCell) AndAlso Not IsNothing(sDataGridTestConfig.Item(0, sDataGridTestConfig.CurrentCell.RowIndex).Value) Then


            ' The message box is created only to show the confirmation and is disposed when the
            ' Using block ends.
            Using oMsg As MyMessageBox = New MyMessageBox

                ' Pushes any pending grid edit into the bound data before the adapters read it.
                Me.Validate()
                ' Mono's Validate does nothing; this ends the current rows' edits so Update sees them.
                Me.BindingContext(sDataGridTestConfigChild.DataSource).EndCurrentEdit()
                Me.BindingContext(sDataGridTestConfig.DataSource).EndCurrentEdit()

                ' The shared connection is opened only if it is closed, and it is closed again
                ' after both updates.
                If _databaseConnection.State = ConnectionState.Closed Then

                    _databaseConnection.Open()

                End If

                ' Table1 is written first. Then the argument adapter's update command receives the
                ' selected test id in its TEST_ID parameter before Table2 is written.
                ' Integer.Parse throws if that cell does not hold a numeric id.
                _testConfigAdapter.Update(_testDataSet, "Table1")
                _argDefinitionAdapter.UpdateCommand.Parameters("TEST_ID").Value = Integer.Parse(sDataGridTestConfig.Item(0, sDataGridTestConfig.CurrentCell.RowIndex).Value)
                _argDefinitionAdapter.Update(_testDataSet, "Table2")

                _databaseConnection.Close()

                oMsg.fnShowMessage("Saved!", 1)
                ' Keeps the "Saved!" message up for half a second. This blocks the UI thread for
                ' that time.
                Threading.Thread.Sleep(500)

            End Using

        End If

    End Sub

    ''' <summary>
    ''' Replaces the argument definitions of the selected test with the arguments of its procedure.
    ''' They are read from all_arguments over a separate connection built from
    ''' conSourceConnectionString. The old definitions are deleted in the database with a direct
    ''' statement and removed from Table2. The fetched rows are added as new rows and written with
    ''' the adapter. The method ends by clicking the save button, so SaveTestConfig runs as well.
    ''' </summary>
    Private Sub LoadTestParameters(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttestOverwriteParam.Click

        Using OracleCon As New OracleConnection()
            OracleCon.ConnectionString = conSourceConnectionString
            OracleCon.Open()

            Using OracleCMD As New OracleCommand()
                OracleCMD.Connection = OracleCon
                OracleCMD.CommandType = CommandType.Text
                ' Binding by name lets the single OVERLOAD parameter fill both :OVERLOAD
                ' references in the query. NVL with '-' lets a null package name match stand-alone
                ' procedures, and a null overload matches every overload.
                OracleCMD.BindByName = True

                OracleCMD.CommandText = "
SELECT 
	:TEST_ID as TEST_ID, 
	arg.ARGUMENT_NAME, 
	arg.POSITION, 
	arg.DATA_TYPE, 
	arg.IN_OUT,	
	CAST(NULL AS NUMBER) AS IS_REQUIRED, 
	CASE 
		WHEN arg.ARGUMENT_NAME = 'P_PAGE' THEN '1'
		WHEN arg.ARGUMENT_NAME = 'P_PAGE_SIZE' THEN '10'
		ELSE CAST(NULL AS VARCHAR2(500)) 
	END AS DEFAULT_VALUE,
	CAST(NULL AS NUMBER) AS GROUP_ID,
	CAST(NULL AS VARCHAR2(1000)) AS QUERY_VALUE
FROM 
	all_arguments arg 
WHERE
    arg.OWNER = :OWNER 
    AND NVL(arg.PACKAGE_NAME,'-') = NVL(:PACKAGE_NAME,'-') 
    AND arg.OBJECT_NAME = :OBJECT_NAME	
    AND (arg.OVERLOAD = :OVERLOAD OR :OVERLOAD is null)	
ORDER BY 
	arg.POSITION"

                OracleCMD.Parameters.Add("TEST_ID", OracleDbType.Int64).Direction = ParameterDirection.Input
                OracleCMD.Parameters("TEST_ID").Value = Integer.Parse(sDataGridTestConfig.Item(0, sDataGridTestConfig.CurrentCell.RowIndex).Value)
                OracleCMD.Parameters.Add("OWNER", OracleDbType.Varchar2, 100).Direction = ParameterDirection.Input
                OracleCMD.Parameters("OWNER").Value = sDataGridTestConfig.Item("OWNER", sDataGridTestConfig.CurrentCell.RowIndex).Value
                OracleCMD.Parameters.Add("PACKAGE_NAME", OracleDbType.Varchar2, 100).Direction = ParameterDirection.Input
                OracleCMD.Parameters("PACKAGE_NAME").Value = sDataGridTestConfig.Item("PACKAGE_NAME", sDataGridTestConfig.CurrentCell.RowIndex).Value
                OracleCMD.Parameters.Add("OBJECT_NAME", OracleDbType.Varchar2, 100).Direction = ParameterDirection.Input
                OracleCMD.Parameters("OBJECT_NAME").Value = sDataGridTestConfig.Item("OBJECT_NAME", sDataGridTestConfig.CurrentCell.RowIndex).Value
                OracleCMD.Parameters.Add("OVERLOAD", OracleDbType.Varchar2, 40).Direction = ParameterDirection.Input
                OracleCMD.Parameters("OVERLOAD").Value = sDataGridTestConfig.Item("OVERLOAD", sDataGridTestConfig.CurrentCell.RowIndex).Value

                Try
                    Dim OracleReader = OracleCMD.ExecuteReader
                    ' With no rows, the existing definitions are kept and a message names the
                    ' owner and object that were searched.
                    If OracleReader.HasRows() Then


                        If _databaseConnection.State = ConnectionState.Closed Then

                            _databaseConnection.Open()

                        End If

                        ' The old definitions are deleted with a direct statement because the
                        ' Table2 rows are later detached rather than marked deleted, so the
                        ' adapter will not issue deletes for them.
                        Using deleteCmd As New OracleCommand

                            deleteCmd.Connection = _databaseConnection
                            deleteCmd.CommandType = CommandType.Text
                            deleteCmd.CommandText = "DELETE FROM DBMAN_PROC_ARG_DEFINITION where TEST_ID = :TEST_ID"
                            deleteCmd.Parameters.Add("TEST_ID", OracleDbType.Int64).Direction = ParameterDirection.Input
                            deleteCmd.Parameters("TEST_ID").Value = Integer.Parse(sDataGridTestConfig.Item(0, sDataGridTestConfig.CurrentCell.RowIndex).Value)
                            deleteCmd.ExecuteNonQuery()

                        End Using

                        Dim testArgumentRows = From row In _testDataSet.Tables("Table2")
                             Where row("TEST_ID") = Integer.Parse(sDataGridTestConfig.Item(0, sDataGridTestConfig.CurrentCell.RowIndex).Value)
                             Select row

                        ' ToList takes a copy of the matches first, so removing rows does not
                        ' change the collection being enumerated. Rows.Remove detaches each row
                        ' outright.
                        For Each rowToDelete In testArgumentRows.ToList
                            _testDataSet.Tables("Table2").Rows.Remove(rowToDelete)
                        Next


                        While OracleReader.Read
                            ' The array is matched to Table2 by position, so Table2's column order
                            ' must follow these nine query columns. Each row is added in the Added
                            ' state, which the adapter writes as an insert.
                            _testDataSet.Tables("Table2").Rows.Add(New Object() _
                                                              {OracleReader.Item("TEST_ID"),
                                                               OracleReader.Item("ARGUMENT_NAME"),
                                                               OracleReader.Item("POSITION"),
                                                               OracleReader.Item("DATA_TYPE"),
                                                               OracleReader.Item("IN_OUT"),
                                                               OracleReader.Item("IS_REQUIRED"),
                                                               OracleReader.Item("DEFAULT_VALUE"),
                                                               OracleReader.Item("GROUP_ID"),
                                                               OracleReader.Item("QUERY_VALUE")})

                        End While

                        _argDefinitionAdapter.Update(_testDataSet, "Table2")

                    Else
                        MsgBox("No rows returned for owner: " & sDataGridTestConfig.Item("OWNER", sDataGridTestConfig.CurrentCell.RowIndex).Value & " and object name: " & sDataGridTestConfig.Item("OBJECT_NAME", sDataGridTestConfig.CurrentCell.RowIndex).Value)
                    End If

                    OracleReader.Close()

                Catch ex As Exception
                    MsgBox("Error while fetching test parameters: " + ex.Message, MsgBoxStyle.SystemModal)
                    ' On any error the method leaves here and skips the final update and the save
                    ' click below.
                    Exit Sub
                End Try

            End Using

        End Using

        ' This also runs when no arguments were found. The save click then runs SaveTestConfig,
        ' which writes Table1 and Table2 again and shows the confirmation.
        _argDefinitionAdapter.Update(_testDataSet, "Table2")
        SaveTestChanges.PerformClick()

    End Sub


    ''' <summary>
    ''' Keeps the module "like" and "all" boxes opposite. CheckedChanged fires only when the value
    ''' actually changes, so the two handlers stop after one round. For example, checking Like
    ''' clears All, which enables filterModule. Checking All disables filterModule and clears Like,
    ''' whose handler then sets All to True again without raising another change.
    ''' </summary>
    Private Sub SetModuleFilterAll(sender As System.Object, e As System.EventArgs) Handles filterModuleWithLike.CheckedChanged
        filterModuleWithAll.Checked = Not filterModuleWithLike.Checked
    End Sub

    Private Sub ToggleModuleFilter(sender As System.Object, e As System.EventArgs) Handles filterModuleWithAll.CheckedChanged
        If filterModuleWithAll.Checked Then
            filterModule.Enabled = False
            filterModuleWithLike.Checked = Not filterModuleWithAll.Checked
        Else
            filterModule.Enabled = True
        End If
    End Sub

    Private Sub IgnoreProjectLoadCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles loadRunWorker.RunWorkerCompleted

    End Sub

    ''' <summary>
    ''' Reports whether the run was cancelled and returns the controls to idle. The cancel button is
    ''' hidden but enabled again, because CancelTestRun disabled it. This leaves it ready for the
    ''' next run.
    ''' </summary>
    Private Sub OnTestRunCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles testRunWorker.RunWorkerCompleted

        If e.Cancelled Then
            txTestResultProgressBar.Text = "Cancelled!"
        Else
            txTestResultProgressBar.Text = "Completed!"
        End If
        btTestExecutionCancel.Visible = False
        btTestExecutionCancel.Enabled = True

        ProgressBar1.Enabled = False
        ProgressBar1.Value = 0

    End Sub

    ''' <summary>
    ''' Turns rows that each hold one object in one environment into one row per OBJECT_TYPE and
    ''' OBJECT_NAME. Each row gets a last-DDL time for DEV, TEST and PROD and an invalid flag per
    ''' environment. Nothing is done when the table is Nothing.
    ''' </summary>
    Private Sub LoadEnvironmentComparison(environmentObjects As DataTable)

        If Not IsNothing(environmentObjects) Then

            Dim queryGroupBy = (From obj In environmentObjects.AsEnumerable
                               Group By OBJECT_TYPE = obj("OBJECT_TYPE"), OBJECT_NAME = obj("OBJECT_NAME")
                               Into Groups = Group).ToList

            ' New Integer starts at 0. The counter is reset for each group.
            Dim environmentCounter As New Integer

            sDataGridEnvironmentsComparison.ScrollBars = ScrollBars.Both
            sDataGridEnvironmentsComparison.Enabled = True

            Dim comparisonTable As New DataTable
            comparisonTable.Columns.Add("OBJECT_TYPE", GetType(String))
            comparisonTable.Columns.Add("OBJECT_NAME", GetType(String))
            comparisonTable.Columns.Add("DEV", GetType(DateTime))
            comparisonTable.Columns.Add("TEST", GetType(DateTime))
            comparisonTable.Columns.Add("PROD", GetType(DateTime))

            comparisonTable.Columns.Add("DEV_INVALID", GetType(String))
            comparisonTable.Columns.Add("TEST_INVALID", GetType(String))
            comparisonTable.Columns.Add("PROD_INVALID", GetType(String))

            ' rowIndex always points at the row just added, so it equals the position of the
            ' current group.
            Dim rowIndex As Integer = -1

            For Each group In queryGroupBy
                rowIndex = rowIndex + 1
                ' The date cells start empty and stay empty for any environment that has no row
                ' for this object.
                comparisonTable.Rows.Add(group.OBJECT_TYPE.ToString, group.OBJECT_NAME.ToString, Nothing, Nothing, Nothing)
                comparisonTable.Columns(2).AllowDBNull = True
                comparisonTable.Columns(2).ReadOnly = False

                environmentCounter = 0
                For Each dataRowObject In group.Groups

                    ' The target column is ENVIRONMENT_TYPE + 1, so type 1 fills DEV (column 2), 2
                    ' fills TEST and 3 fills PROD. The invalid flag uses + 4, so type 1 sets
                    ' DEV_INVALID (column 5). Other type values land on the name columns or past
                    ' the end. A second row for the same environment overwrites the first.
                    comparisonTable.Rows(rowIndex).Item(Short.Parse(group.Groups(environmentCounter)("ENVIRONMENT_TYPE")) + 1) = group.Groups(environmentCounter)("LAST_DDL_TIME")
                    ' Any status other than "VALID" sets the flag. It is stored as "1" because the
                    ' flag columns are strings.
                    If group.Groups(environmentCounter)("STATUS") <> "VALID" Then
                        comparisonTable.Rows(rowIndex).Item(Short.Parse(group.Groups(environmentCounter)("ENVIRONMENT_TYPE")) + 4) = 1
                    End If
                    environmentCounter = environmentCounter + 1

                Next

            Next

            Dim dv As DataView
            ' When the date box is checked, only objects changed on or after the chosen date in at
            ' least one environment are kept. The date is formatted with the invariant culture
            ' because DataView filter literals between # signs are read that way. An empty date
            ' never matches, so only the other environments can keep such a row.
            If dtDDLDevChgDate.Checked = True Then
                dv = New DataView(comparisonTable, String.Format(CultureInfo.InvariantCulture.DateTimeFormat, "DEV >= #{0}#", dtDDLDevChgDate.Value) + " OR " + String.Format(CultureInfo.InvariantCulture.DateTimeFormat, "TEST >= #{0}#", dtDDLDevChgDate.Value) + " OR " + String.Format(CultureInfo.InvariantCulture.DateTimeFormat, "PROD >= #{0}#", dtDDLDevChgDate.Value), "OBJECT_TYPE Asc, OBJECT_NAME Asc", DataViewRowState.CurrentRows)
            Else
                ' "1 = 1" keeps every row. Both branches sort by type and then by name.
                dv = New DataView(comparisonTable, "1 = 1 ", "OBJECT_TYPE Asc, OBJECT_NAME Asc", DataViewRowState.CurrentRows)
            End If

            sDataGridEnvironmentsComparison.DataSource = dv

            ' Columns 2 to 4 are the DEV, TEST and PROD dates only if the grid generates its
            ' columns in the table's order. They get the same escaped date-time format as the
            ' scripts grid.
            With sDataGridEnvironmentsComparison
                .Columns(2).DefaultCellStyle.Format = _dateFormat.Replace("/", "\/") + " " + _timeFormat
                .Columns(2).ValueType = GetType(DateTime)
                .Columns(3).DefaultCellStyle.Format = _dateFormat.Replace("/", "\/") + " " + _timeFormat
                .Columns(3).ValueType = GetType(DateTime)
                .Columns(4).DefaultCellStyle.Format = _dateFormat.Replace("/", "\/") + " " + _timeFormat
                .Columns(4).ValueType = GetType(DateTime)
            End With

        End If

    End Sub

End Class
