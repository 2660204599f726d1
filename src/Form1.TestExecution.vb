' Runs one configured Oracle procedure test many times on a background worker and records each
' run. First, argument queries taken from the child grid are randomised and limited to the run
' count, and their values are stored per run in DBMAN_PROC_TEST_RUN_PARAM_PREP. Then, for each
' run, DBMAN_PROC_TEST_EXEC_PREP returns the query text, which is executed on the source database
' inside a PL/SQL block that stamps its start and end. The result is inserted into
' DBMAN_PROC_TEST_RUNS. One clock-based group number ties the prepared arguments, the prepared
' queries and the saved rows together. Controls are updated through Invoke, with duration
' statistics refreshed after each run and finished after the last one.
Imports Oracle.ManagedDataAccess.Client
Imports ScintillaNET
Imports System.ComponentModel
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Text.RegularExpressions
Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Handles testRunWorker.DoWork, so it runs off the UI thread. Every setting is read from
    ''' whichever row of sDataGridTestConfig holds the current cell at the moment of each read, and
    ''' that row is re-read at several points. Repository work (argument rows, query preparation,
    ''' results) uses conConnectionString. The argument queries and the test itself run on
    ''' conSourceConnectionString.
    ''' </summary>
    Private Sub ExecuteTestRuns(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles testRunWorker.DoWork
        ' Column 0 of the current config row is the test id, written into every argument row and
        ' result row.
        Dim TestID As Integer = sDataGridTestConfig.Item(0, sDataGridTestConfig.CurrentCell.RowIndex).Value
        ' Produces "PACKAGE.OBJECT" when PACKAGE_NAME has a value and just OBJECT_NAME when it is
        ' NULL; for example PKG and PROC give "PKG.PROC". It is only used in the chart title.
        Dim testName As String = IIf(IsDBNull(sDataGridTestConfig.Item("PACKAGE_NAME", sDataGridTestConfig.CurrentCell.RowIndex).Value), "", sDataGridTestConfig.Item("PACKAGE_NAME", sDataGridTestConfig.CurrentCell.RowIndex).Value & ".") & sDataGridTestConfig.Item("OBJECT_NAME", sDataGridTestConfig.CurrentCell.RowIndex).Value
        Dim queryText As String = ""
        Dim runNumber As Long
        Dim queryRunStartText As String, queryRunEndText As String
        ' -1 means the run count has not been read yet. The loop condition at 182 keeps going
        ' while it is -1, and the first pass sets it at 213.
        Dim numOfRuns As Integer = -1
        Dim resultStatusParameter As String, resultCursorParameter As String, resultCursor2Parameter As String
        ' 1 for a run that executed and returned its outputs, 0 otherwise; it is saved as
        ' IS_SUCCESSFULL_RUN.
        Dim isRunSuccess As Integer
        Dim errorText As String
        Dim queryStatus As Integer
        Dim numRows As Long
        Dim oracDataReader As OracleDataReader
        Dim profileId As Integer = 0
        ' Fourteen clock digits (yyyyMMddHHmmss) fit in a Long and serve as TEST_RUN_GROUP_ID for
        ' every row this call writes. Two tests started in the same second would get the same
        ' number.
        Dim testGroupNumber As Long = Long.Parse(Date.Now.ToString("yyyyMMddHHmmss"))
        Dim sumExecutionTime As Double = 0
        ' Time of the last average-duration refresh; 508-512 use it to refresh txAvgDur at most
        ' about every half second.
        Dim lastReport = Date.Now
        ' Controls are written on the UI thread: Mono's text boxes are not safe to change from this one.
        Invoke(New MethodInvoker(Sub()
        ' Shows the group id so the saved parameter and run rows for this test can be found.
        _testProgressForm.txTestGroupNumber.Text = testGroupNumber
        Dim chartTable = New DataTable()
        chartTable.Columns.Add("RUN_ID")
        chartTable.Columns.Add("DURATION")

        ' Styles the progress chart: no grid lines, run number on X and duration in seconds on Y.
        With _testProgressForm.Chart1.ChartAreas(0)
            .BackColor = Color.Azure
            .ShadowColor = Color.Red
            .Area3DStyle.Enable3D = False
            .AxisX.MajorGrid.Enabled = False
            .AxisX.LabelStyle.Font = New Font("Times New Roman", 11, FontStyle.Italic)
            .AxisY.MajorGrid.Enabled = False
            .AxisX.Title = "Execution #"
            .AxisX.TitleAlignment = StringAlignment.Far
            .AxisX.TextOrientation = TextOrientation.Horizontal
            .AxisY.Title = "Query Duration [sec]"
            .AxisY.TitleAlignment = StringAlignment.Far
            .AxisY.TextOrientation = TextOrientation.Rotated270
        End With
        _testProgressForm.Chart1.Series(0).IsValueShownAsLabel = False
        ' Adds a chart title. Later steps overwrite Titles(0).Text, first with a preparing message
        ' and then with the test description.
        With _testProgressForm.Chart1.Titles.Add("Execution Of test statistics")
            .ForeColor = Color.Black
            .BackColor = Color.WhiteSmoke
            .Font = New Font("Times New Roman", 10, FontStyle.Regular)
            .BorderColor = Color.Black
            .BorderDashStyle = ChartDashStyle.DashDotDot
        End With
        ' A series named "Series1" must exist when this runs. After the rename, the lookups below
        ' must use currentSeries.Name because the old name no longer resolves.
        Dim currentSeries As Series = _testProgressForm.Chart1.Series("Series1")
        currentSeries.Name = "Duration [sec]"
        _testProgressForm.Chart1.Series(currentSeries.Name).ChartType = SeriesChartType.Line
        _testProgressForm.Chart1.Series(currentSeries.Name).Font = New Font("Times New Roman", 11, FontStyle.Bold)
        _testProgressForm.Chart1.Series(currentSeries.Name).ChartType = SeriesChartType.Line
        _testProgressForm.Chart1.Series(currentSeries.Name).LabelForeColor = Color.DarkGreen
        End Sub))

        ' Repository connection, opened only when needed and closed again. It is shared by the
        ' argument inserts and by the per-run DBMAN_PROC_TEST_EXEC_PREP call.
        Dim testArgConnection As New OracleConnection
        testArgConnection.ConnectionString = conConnectionString

        'Prepare query arguments
        _testProgressForm.Chart1.Titles(0).Text = "Preparing test groups query arguments"
        ' Rows with a GROUP_ID are grouped by their QUERY_VALUE text. Each group is one
        ' argument query whose columns feed the rows of that group.
        Dim groupTableList = sDataGridTestConfigChild.Rows.Cast(Of DataGridViewRow).Where(Function(row As DataGridViewRow)
                                                                                              ' Only child rows with a GROUP_ID take part in
                                                                                              ' argument preparation.
                                                                                              Return Not IsDBNull(row.Cells("GROUP_ID").Value)
                                                                                          End Function).GroupBy(Function(row As DataGridViewRow)
                                                                                                                    ' Rows sharing the same QUERY_VALUE text form one
                                                                                                                    ' group, exposed as .QUERY and .Rows, so one
                                                                                                                    ' argument query is run per distinct text.
                                                                                                                    Return row.Cells("QUERY_VALUE").Value
                                                                                                                End Function, Function(g As Object, rows As IEnumerable(Of DataGridViewRow)) New With {Key .QUERY = g, Key .Rows = rows}).ToList
        ' A single source connection serves every group's argument query. It is opened on first
        ' use at 86 and stays open until this Using ends.
        Using connection As New OracleConnection()
            connection.ConnectionString = conSourceConnectionString
            For Each group In groupTableList
                Dim groupQuery As String
                ' The 0 To 0 range makes this body run exactly once per group.
                For groupRun As Integer = 0 To 0
                    Dim argumentRowNumber As Integer = 0
                    ' Every row in the group has the same QUERY_VALUE by construction, so the
                    ' first row's text stands for the group.
                    groupQuery = group.Rows.ElementAtOrDefault(0).Cells("QUERY_VALUE").Value

                    ' Shuffles and caps the argument rows. For example, "select a, b from t" with
                    ' 5 runs becomes "Select * from (select a, b from t ORDER BY dbms_random.value
                    ' )x WHERE ROWNUM <= 5". Because an ORDER BY is appended directly, the
                    ' configured query cannot end with its own ORDER BY.
                    groupQuery = "Select * from (" + groupQuery + " ORDER BY dbms_random.value )x WHERE ROWNUM <= " & sDataGridTestConfig.Item("NUM_OF_EXECUTION_RUNS", sDataGridTestConfig.CurrentCell.RowIndex).Value

                    If connection.State = ConnectionState.Closed Then
                        connection.Open()
                    End If

                    ' One insert command per group is reused for every argument value; only the
                    ' parameter values change per row.
                    Using testArgsCmd As New OracleCommand
                        testArgsCmd.Connection = testArgConnection
                        testArgsCmd.CommandType = CommandType.Text
                        ' No column list is given, so the values go into the table's columns in
                        ' declared order. BindByName stays at its default, so the six parameters
                        ' bind by position to the six placeholders in the order they are added
                        ' below.
                        testArgsCmd.CommandText = "INSERT INTO DBMAN_PROC_TEST_RUN_PARAM_PREP VALUES (:TEST_RUN_GROUP_ID, :TEST_ID, :TEST_ARG_GROUP_ID,:TEST_RUN_ID, :ARGUMENT_NAME, :VALUE)"
                        testArgsCmd.Parameters.Add("TEST_RUN_GROUP_ID", OracleDbType.Int64).Direction = System.Data.ParameterDirection.Input
                        testArgsCmd.Parameters.Add("TEST_ID", OracleDbType.Int64).Direction = System.Data.ParameterDirection.Input
                        testArgsCmd.Parameters.Add("TEST_ARG_GROUP_ID", OracleDbType.Int16).Direction = System.Data.ParameterDirection.Input
                        testArgsCmd.Parameters.Add("TEST_ARG_GROUP_RUN", OracleDbType.Int64).Direction = System.Data.ParameterDirection.Input
                        testArgsCmd.Parameters.Add("ARGUMENT_NAME", OracleDbType.Varchar2, 50).Direction = System.Data.ParameterDirection.Input
                        ' A single argument value is limited to 1000 characters.
                        testArgsCmd.Parameters.Add("VALUE", OracleDbType.Varchar2, 1000).Direction = System.Data.ParameterDirection.Input

                        Using cmd As New OracleCommand
                            cmd.Connection = connection
                            cmd.CommandType = CommandType.Text
                            cmd.CommandText = groupQuery

                            Try
' Target of the GoTo at 162. The query is re-run while fewer argument rows than runs have been
' written, and numbering continues from argumentRowNumber. For example, 5 runs and a query
' yielding 2 rows give runs 1-2, then 3-4, then 5-6, then stop. A query yielding no rows leaves
' the count at 0 and is not repeated.
RunGroupQuery:
                                Dim dataReader As OracleDataReader = cmd.ExecuteReader
                                If dataReader.HasRows Then
                                    ' Each schema row describes one result column. It is used
                                    ' below to detect date columns so they are written as yyyyMMdd
                                    ' text instead of ToString output.
                                    Dim schemaTable As DataTable = dataReader.GetSchemaTable()
                                    ' The repository connection is opened only when there are
                                    ' values to insert, and closed at 157 once the reader is
                                    ' drained.
                                    If testArgConnection.State = ConnectionState.Closed Then
                                        testArgConnection.Open()
                                    End If
                                    While dataReader.Read
                                        ' A 1-based counter over every row read for this group,
                                        ' across repeats. It becomes TEST_ARG_GROUP_RUN, the run
                                        ' number these values belong to.
                                        argumentRowNumber = argumentRowNumber + 1
                                        'write data to db 
                                        Dim tempvalueString As String = ""
                                        ' Joins all columns of the row with "|". For example, 42,
                                        ' a date and ABC become "42|yyyyMMdd|ABC", which is split
                                        ' again at 127. A value containing "|" would split into
                                        ' extra pieces and shift the values handed to later rows.
                                        For columnIndex As Integer = 0 To dataReader.FieldCount - 1
                                            If columnIndex = 0 Then
                                                tempvalueString = If(schemaTable.Rows(columnIndex).Item(11).Name = "DateTime", dataReader.GetOracleDate(columnIndex).Value.ToString("yyyyMMdd"), dataReader(columnIndex).ToString)
                                            Else
                                                tempvalueString = tempvalueString & "|" & If(schemaTable.Rows(columnIndex).Item(11).Name = "DateTime", dataReader.GetOracleDate(columnIndex).Value.ToString("yyyyMMdd"), dataReader(columnIndex).ToString)
                                            End If
                                        Next
                                        Dim currentrowid As Integer = 0
                                        Dim tempArray() As String
                                        tempArray = tempvalueString.Split(New Char() {"|"c})

                                        ' The group's rows are paired with columns by position:
                                        ' the first row gets column 0, the second gets column 1,
                                        ' and so on. Rows ARG_A and ARG_B with "1|X" store ARG_A=1
                                        ' and ARG_B=X. A group with more rows than columns fails
                                        ' at the VALUE assignment; that error is caught by the
                                        ' outer Catch at 166 and ends this group's loading.
                                        For Each ro As DataGridViewRow In group.Rows
                                            'TEST_RUN_GROUP_ID, TEST_ID, TEST_ARG_GROUP_ID TEST_RUN_ID, ARGUMENT_NAME, VALUE
                                            testArgsCmd.Parameters("TEST_RUN_GROUP_ID").Value = testGroupNumber
                                            testArgsCmd.Parameters("TEST_ID").Value = TestID
                                            testArgsCmd.Parameters("TEST_ARG_GROUP_ID").Value = ro.Cells("GROUP_ID").Value
                                            testArgsCmd.Parameters("TEST_ARG_GROUP_RUN").Value = argumentRowNumber
                                            testArgsCmd.Parameters("ARGUMENT_NAME").Value = ro.Cells("ARGUMENT_NAME").Value.ToString
                                            testArgsCmd.Parameters("VALUE").Value = tempArray(currentrowid)


                                            Try
                                                ' One row is inserted per argument per run number.
                                                testArgsCmd.ExecuteNonQuery()
                                            Catch ex As Exception
                                                MsgBox("Error while preparing test argument values with exception:" & ex.ToString, MsgBoxStyle.SystemModal)
                                                isRunSuccess = 0
                                                ' A failed insert for a row without GROUP_ID jumps
                                                ' to Finish, which skips every test run and
                                                ' only resets the button and status text. Other
                                                ' insert failures are shown and the loop carries on.
                                                If IsDBNull(ro.Cells("GROUP_ID").Value) = True Then
                                                    GoTo Finish
                                                End If
                                            End Try
                                            ' Advances to the next column for the next row of the
                                            ' group.
                                            currentrowid = currentrowid + 1
                                        Next


                                    End While
                                    ' The repository connection is released after each pass over
                                    ' the argument query, including each repeat.
                                    testArgConnection.Close()
                                End If
                                ' The reader is closed before a possible repeat, so the same
                                ' command can be executed again.
                                dataReader.Close()
                                ' A repeat runs the same shuffled query again, so the same source
                                ' rows can appear in more than one run.
                                If argumentRowNumber > 0 Then
                                    If argumentRowNumber < Integer.Parse(CStr(sDataGridTestConfig.Item("NUM_OF_EXECUTION_RUNS", sDataGridTestConfig.CurrentCell.RowIndex).Value)) Then
                                        GoTo RunGroupQuery
                                    End If

                                End If
                            Catch ex As Exception
                                ' The message includes the full wrapped query so the failing SQL
                                ' can be seen. Loading then continues with the next group.
                                MsgBox("Error while executing test argument query with exception:" & ex.ToString & groupQuery, MsgBoxStyle.SystemModal)
                                isRunSuccess = 0
                            End Try
                        End Using
                    End Using
                Next

            Next
        End Using


        ' Once arguments are prepared, the chart title names the test and the selected source
        ' environment.
        _testProgressForm.Chart1.Titles(0).Text = "Test #" & TestID & ", " & testName & " on " & cbDeployManagerSourceDatabaseEnvironment.Text

        ' In VB the bound is the last index, so N runs give N+1 slots. Runs fill indexes 0 to N-1
        ' and the last slot stays 0, which takes part in the sort and median at 526.
        Dim testrunTimeArray(sDataGridTestConfig.Item("NUM_OF_EXECUTION_RUNS", sDataGridTestConfig.CurrentCell.RowIndex).Value) As Double
        runNumber = 0
        ' On the first pass numOfRuns is -1, so the loop always starts; afterwards it stops at
        ' numOfRuns runs. 10000 is a hard ceiling regardless of the configured count.
        While (numOfRuns = -1 Or runNumber < numOfRuns) And (runNumber < 10000)
            runNumber = runNumber + 1
            Invoke(New MethodInvoker(Sub()
            _testProgressForm.txTestProgressText.Text = "Preparing query"
            _testProgressForm.txTestProgressText.Refresh()
            End Sub))

            'Prepare query
            If testArgConnection.State = ConnectionState.Closed Then
                ' The repository connection is reopened for each run's query preparation and
                ' closed again at 218.
                testArgConnection.Open()
            End If
            ' _repositoryCommand is replaced every run, so its parameters are built fresh each
            ' time.
            _repositoryCommand = testArgConnection.CreateCommand
            'Declare parameters: 
            _repositoryCommand.Parameters.Add("P_TEST_RUN_GROUP_ID", OracleDbType.Int64).Direction = System.Data.ParameterDirection.Input
            _repositoryCommand.Parameters("P_TEST_RUN_GROUP_ID").Value = testGroupNumber
            _repositoryCommand.Parameters.Add("P_TEST_ID", OracleDbType.Int64).Direction = System.Data.ParameterDirection.Input
            _repositoryCommand.Parameters("P_TEST_ID").Value = TestID
            _repositoryCommand.Parameters.Add("P_TEST_RUN_ID", OracleDbType.Int64).Direction = System.Data.ParameterDirection.Input
            _repositoryCommand.Parameters("P_TEST_RUN_ID").Value = runNumber
            ' The prepared query text comes back in P_QUERY, limited to 4000 characters, which
            ' matches the queryTest and QUERY parameters used later.
            _repositoryCommand.Parameters.Add("P_QUERY", OracleDbType.Varchar2, 4000).Direction = System.Data.ParameterDirection.Output
            'Execute procedure command
            _repositoryCommand.CommandText = "DBMAN_PROC_TEST_EXEC_PREP"
            _repositoryCommand.CommandType = CommandType.StoredProcedure
            Try
                ' DBMAN_PROC_TEST_EXEC_PREP is given the group, test and run numbers and returns
                ' the text to execute for this run.
                _repositoryCommand.ExecuteNonQuery()
                queryText = _repositoryCommand.Parameters("P_QUERY").Value.ToString
            Catch ex As Exception
                ' On failure the run still goes ahead, and this comment text is what gets executed
                ' and saved as QUERY.
                queryText = "/*error in query prepare statement*/"
            End Try

            ' Run count and output-argument settings are read once, on the first run. A NULL
            ' setting becomes Nothing, and the branch at 234 uses that.
            If numOfRuns = -1 Then
                numOfRuns = sDataGridTestConfig.Item("NUM_OF_EXECUTION_RUNS", sDataGridTestConfig.CurrentCell.RowIndex).Value
                resultStatusParameter = If(IsDBNull(sDataGridTestConfig.Item("OUT_STATUS_ARGUMENT", sDataGridTestConfig.CurrentCell.RowIndex).Value), Nothing, sDataGridTestConfig.Item("OUT_STATUS_ARGUMENT", sDataGridTestConfig.CurrentCell.RowIndex).Value)
                resultCursorParameter = If(IsDBNull(sDataGridTestConfig.Item("OUT_CURSOR_ARGUMENT", sDataGridTestConfig.CurrentCell.RowIndex).Value), Nothing, sDataGridTestConfig.Item("OUT_CURSOR_ARGUMENT", sDataGridTestConfig.CurrentCell.RowIndex).Value)
                resultCursor2Parameter = If(IsDBNull(sDataGridTestConfig.Item("OUT_CURSOR2_ARGUMENT", sDataGridTestConfig.CurrentCell.RowIndex).Value), Nothing, sDataGridTestConfig.Item("OUT_CURSOR2_ARGUMENT", sDataGridTestConfig.CurrentCell.RowIndex).Value)
            End If
            ' Closes the repository connection before the source query starts.
            testArgConnection.Close()
            ' -1 means rows were not counted and is stored as NULL; a failed run keeps it.
            numRows = -1
            'Test execution: 
            Using connection As New OracleConnection()
                connection.ConnectionString = conSourceConnectionString
                ' A new source connection per run; it is disposed at the end of this Using,
                ' including when a GoTo leaves it.
                connection.Open()
                Invoke(New MethodInvoker(Sub()
                _testProgressForm.txTestProgressText.Text = "Executing test"
                _testProgressForm.txTestProgressText.Refresh()
                End Sub))

                Using cmd As New OracleCommand
                    cmd.Connection = connection
                    ' Binding by name means the order of Parameters.Add does not have to follow
                    ' the placeholder order in the block.
                    cmd.BindByName = True
                    cmd.CommandType = CommandType.Text
                    ' Four variants are chosen by whether status and cursor output arguments are
                    ' configured; only their presence matters, not their text. This one passes
                    ' both: the prepared text must take two positional binds, a status first and a
                    ' cursor second.
                    If Not IsNothing(resultStatusParameter) And Not IsNothing(resultCursorParameter) Then
                        ' Start and end are stamped with SYSTIMESTAMP inside the same block around
                        ' EXECUTE IMMEDIATE. The measured duration is therefore database-side
                        ' time, excluding network round trips and the row fetch at 423. The stamp
                        ' format is what 442 and 476 parse.
                        cmd.CommandText = "DECLARE " &
                                                     "TYPE curtype IS REF CURSOR; " &
                                                     "P_REZULTAT  curtype; " &
                                                     "P_STATUS NUMBER; " &
                                                     "P_OUT_STATUS NUMBER; " &
                                                     "vStart varchar2(100); " &
                                                     "vEnd varchar2(100); " &
                                                     "BEGIN :vStart:= TO_CHAR(SYSTIMESTAMP,'YYYY-MM-DD HH24:MI:SS:FF' ); " &
                                                     "EXECUTE IMMEDIATE :queryTest using in out P_STATUS, in out :P_REZULTAT; " &
                                                     ":vEnd := TO_CHAR(SYSTIMESTAMP,'YYYY-MM-DD HH24:MI:SS:FF' ); " &
                                                     ":P_OUT_STATUS:=P_STATUS; " &
                                                     "END;"
                        cmd.Parameters.Add("vStart", OracleDbType.Varchar2, 100).Direction = System.Data.ParameterDirection.Output
                        cmd.Parameters.Add("queryTest", OracleDbType.Varchar2, 4000).Direction = System.Data.ParameterDirection.Input
                        cmd.Parameters("queryTest").Value = queryText
                        ' The ref cursor filled by the dynamic call is returned here and read as
                        ' oracDataReader.
                        cmd.Parameters.Add("P_REZULTAT", OracleDbType.RefCursor).Direction = System.Data.ParameterDirection.Output
                        cmd.Parameters.Add("vEnd", OracleDbType.Varchar2, 100).Direction = System.Data.ParameterDirection.Output
                        cmd.Parameters.Add("P_OUT_STATUS", OracleDbType.Int64).Direction = System.Data.ParameterDirection.Output

                        ' The text box shows the SQL with bare LF converted to the platform
                        ' newline.
                        Invoke(New MethodInvoker(Sub()
                        tbTestCurrentSQL.Clear()
                        tbTestCurrentSQL.AppendText(Replace(queryText, vbLf, Environment.NewLine))
                        End Sub))
                        Try
                            cmd.ExecuteNonQuery()
                            Invoke(New MethodInvoker(Sub()
                            _testProgressForm.txTestProgressText.Text = "Finished executing"
                            _testProgressForm.txTestProgressText.Refresh()
                            End Sub))
                            isRunSuccess = 1
                            errorText = Nothing
                            ' Start and end come from the database as text in the 'YYYY-MM-DD
                            ' HH24:MI:SS:FF' layout.
                            queryRunStartText = cmd.Parameters("vStart").Value.ToString
                            queryRunEndText = cmd.Parameters("vEnd").Value.ToString

                            Try
                                ' The cursor is taken first, so a status that does not convert still leaves a reader to close.
                                oracDataReader = cmd.Parameters("P_REZULTAT").Value.GetDataReader
                                ' A status that does not convert to Integer lands in the Catch,
                                ' which saves the run with status 0 as failed.
                                queryStatus = cmd.Parameters("P_OUT_STATUS").Value.ToString
                            Catch ex As Exception
                                queryStatus = 0
                                isRunSuccess = 0
                            End Try

                        Catch ex As Exception
                            ' A failed execution stamps start and end from the client clock in a
                            ' layout that the TO_TIMESTAMP at 442 and the substring parse at 476
                            ' both accept. Its recorded duration is therefore close to zero.
                            isRunSuccess = 0
                            errorText = ex.Message
                            queryRunStartText = Date.Now.ToString("yyyy-MM-dd HH:mm:ss:ffffff")
                            queryRunEndText = Date.Now.ToString("yyyy-MM-dd HH:mm:ss:ffffff")
                            connection.Close()
                            ' The jump skips the row count and reader close below, since no reader
                            ' was obtained on this path.
                            GoTo SaveRun
                        End Try

                    ElseIf IsNothing(resultStatusParameter) And Not IsNothing(resultCursorParameter) Then

                        ' Cursor only: the prepared text takes a single positional bind for the
                        ' cursor, which is copied to the :P_REZULTAT output.
                        cmd.CommandText = "DECLARE " &
                                                    "TYPE curtype IS REF CURSOR; " &
                                                    "P_REZULTAT  curtype;  " &
                                                    "P_REZULTAT_OUT  curtype; " &
                                                    "vStart varchar2(100); " &
                                                    "vEnd varchar2(100); " &
                                                    "BEGIN :vStart:= TO_CHAR(SYSTIMESTAMP,'YYYY-MM-DD HH24:MI:SS:FF' ); " &
                                                    "EXECUTE IMMEDIATE :queryTest using in out P_REZULTAT_OUT; " &
                                                    ":vEnd := TO_CHAR(SYSTIMESTAMP,'YYYY-MM-DD HH24:MI:SS:FF' ); " &
                                                    ":P_REZULTAT:=P_REZULTAT_OUT; " &
                                                    "END;"
                        cmd.Parameters.Add("vStart", OracleDbType.Varchar2, 100).Direction = System.Data.ParameterDirection.Output
                        cmd.Parameters.Add("queryTest", OracleDbType.Varchar2, 4000).Direction = System.Data.ParameterDirection.Input
                        cmd.Parameters("queryTest").Value = queryText
                        cmd.Parameters.Add("P_REZULTAT", OracleDbType.RefCursor).Direction = System.Data.ParameterDirection.Output
                        cmd.Parameters.Add("vEnd", OracleDbType.Varchar2, 100).Direction = System.Data.ParameterDirection.Output

                        Invoke(New MethodInvoker(Sub()
                        tbTestCurrentSQL.Text = queryText
                        tbTestCurrentSQL.Refresh()
                        End Sub))
                        Try
                            cmd.ExecuteNonQuery()
                            Invoke(New MethodInvoker(Sub()
                            _testProgressForm.txTestProgressText.Text = "Finished executing"
                            _testProgressForm.txTestProgressText.Refresh()
                            End Sub))
                            isRunSuccess = 1
                            errorText = Nothing
                            queryRunStartText = cmd.Parameters("vStart").Value.ToString
                            queryRunEndText = cmd.Parameters("vEnd").Value.ToString
                            ' No status argument is configured, so 0 is saved as OUT_QUERY_STATUS.
                            queryStatus = 0
                            oracDataReader = cmd.Parameters("P_REZULTAT").Value.GetDataReader
                        Catch ex As Exception
                            isRunSuccess = 0
                            queryStatus = 0
                            errorText = ex.Message
                            queryRunStartText = Date.Now.ToString("yyyy-MM-dd HH:mm:ss:ffffff")
                            queryRunEndText = Date.Now.ToString("yyyy-MM-dd HH:mm:ss:ffffff")
                            connection.Close()
                            GoTo SaveRun
                        End Try

                    ElseIf Not IsNothing(resultStatusParameter) And IsNothing(resultCursorParameter) Then
                        ' Status only: the prepared text takes a single positional bind for the
                        ' status, copied to :P_OUT_STATUS.
                        cmd.CommandText = "DECLARE " &
                                                    "P_STATUS NUMBER; " &
                                                    "P_OUT_STATUS NUMBER; " &
                                                    "vStart varchar2(100); " &
                                                    "vEnd varchar2(100); " &
                                                    "BEGIN :vStart:= TO_CHAR(SYSTIMESTAMP,'YYYY-MM-DD HH24:MI:SS:FF' ); " &
                                                    "EXECUTE IMMEDIATE :queryTest using in out P_STATUS; " &
                                                    ":vEnd := TO_CHAR(SYSTIMESTAMP,'YYYY-MM-DD HH24:MI:SS:FF' ); " &
                                                    ":P_OUT_STATUS:=P_STATUS; " &
                                                    "END;"
                        cmd.Parameters.Add("vStart", OracleDbType.Varchar2, 100).Direction = System.Data.ParameterDirection.Output
                        cmd.Parameters.Add("queryTest", OracleDbType.Varchar2, 4000).Direction = System.Data.ParameterDirection.Input
                        cmd.Parameters("queryTest").Value = queryText
                        cmd.Parameters.Add("vEnd", OracleDbType.Varchar2, 100).Direction = System.Data.ParameterDirection.Output
                        cmd.Parameters.Add("P_OUT_STATUS", OracleDbType.Int64).Direction = System.Data.ParameterDirection.Output

                        Invoke(New MethodInvoker(Sub()
                        tbTestCurrentSQL.Clear()
                        tbTestCurrentSQL.AppendText(Replace(queryText, vbLf, Environment.NewLine))
                        End Sub))
                        Try
                            ' ExecuteReader is used here so that oracDataReader is set for the
                            ' optional count and the Close after this Using.
                            oracDataReader = cmd.ExecuteReader
                            Invoke(New MethodInvoker(Sub()
                            _testProgressForm.txTestProgressText.Text = "Finished executing"
                            _testProgressForm.txTestProgressText.Refresh()
                            End Sub))
                            isRunSuccess = 1
                            errorText = Nothing
                            queryRunStartText = cmd.Parameters("vStart").Value.ToString
                            queryRunEndText = cmd.Parameters("vEnd").Value.ToString

                            Try
                                queryStatus = cmd.Parameters("P_OUT_STATUS").Value.ToString
                            Catch ex As Exception
                                queryStatus = 0
                                isRunSuccess = 0
                            End Try

                        Catch ex As Exception
                            isRunSuccess = 0
                            errorText = ex.Message
                            queryRunStartText = Date.Now.ToString("yyyy-MM-dd HH:mm:ss:ffffff")
                            queryRunEndText = Date.Now.ToString("yyyy-MM-dd HH:mm:ss:ffffff")
                            connection.Close()
                            GoTo SaveRun
                        End Try

                    Else
                        ' No outputs configured: the text is executed with no binds, and only the
                        ' timing is captured.
                        cmd.CommandText = "DECLARE vStart varchar2(100); " &
                                                    "vEnd varchar2(100); " &
                                                    "BEGIN :vStart:= TO_CHAR(SYSTIMESTAMP,'YYYY-MM-DD HH24:MI:SS:FF' ); " &
                                                    "EXECUTE IMMEDIATE :queryTest; " &
                                                    ":vEnd := TO_CHAR(SYSTIMESTAMP,'YYYY-MM-DD HH24:MI:SS:FF' ); " &
                                                    "END;"
                        cmd.Parameters.Add("vStart", OracleDbType.Varchar2, 100).Direction = System.Data.ParameterDirection.Output
                        cmd.Parameters.Add("queryTest", OracleDbType.Varchar2, 4000).Direction = System.Data.ParameterDirection.Input
                        cmd.Parameters("queryTest").Value = queryText
                        cmd.Parameters.Add("vEnd", OracleDbType.Varchar2, 100).Direction = System.Data.ParameterDirection.Output

                        Invoke(New MethodInvoker(Sub()
                        tbTestCurrentSQL.Clear()
                        tbTestCurrentSQL.AppendText(Replace(queryText, vbLf, Environment.NewLine))
                        End Sub))
                        Try
                            ' As in the status-only branch, the reader exists so that the count
                            ' and Close below have something to work on.
                            oracDataReader = cmd.ExecuteReader
                            Invoke(New MethodInvoker(Sub()
                            _testProgressForm.txTestProgressText.Text = "Finished executing"
                            _testProgressForm.txTestProgressText.Refresh()
                            End Sub))
                            isRunSuccess = 1
                            errorText = Nothing
                            queryRunStartText = cmd.Parameters("vStart").Value.ToString
                            queryRunEndText = cmd.Parameters("vEnd").Value.ToString
                            queryStatus = 0
                        Catch ex As Exception
                            isRunSuccess = 0
                            errorText = ex.Message
                            queryRunStartText = Date.Now.ToString("yyyy-MM-dd HH:mm:ss:ffffff")
                            queryRunEndText = Date.Now.ToString("yyyy-MM-dd HH:mm:ss:ffffff")
                            connection.Close()
                            GoTo SaveRun
                        End Try
                    End If
                End Using
                ' Counting loads every returned row into a DataTable. This fetch happens after the
                ' end timestamp, so it does not affect the recorded duration.
                If chkFetchOutputCursorRowCount.Checked = True Then
                    Invoke(New MethodInvoker(Sub()
                    _testProgressForm.txTestProgressText.Text = "Counting records"
                    _testProgressForm.txTestProgressText.Refresh()
                    End Sub))
                    Dim oracTable As New DataTable("QueryResults")
                    oracTable.Load(oracDataReader)
                    numRows = oracTable.Rows.Count

                End If

                ' Each path that reaches here has set oracDataReader; failed executions jumped
                ' past this to SaveRun.
                oracDataReader.Close()
            End Using

            Invoke(New MethodInvoker(Sub()
            _testProgressForm.txTestProgressText.Text = "Saving results"
            _testProgressForm.txTestProgressText.Refresh()
            End Sub))
' Reached both after a normal run and by GoTo from any failed execution, so every run produces one
' result row.
SaveRun:
            'Save to db
            Using resultsConnection As New OracleConnection()
                ' Results go to the repository database, not the source database.
                resultsConnection.ConnectionString = conConnectionString
                resultsConnection.Open()
                Using cmd As New OracleCommand
                    cmd.Connection = resultsConnection
                    ' RUN_START and RUN_END are sent as text and converted with the same format
                    ' mask used to produce them.
                    cmd.CommandText = "INSERT INTO DBMAN_PROC_TEST_RUNS (TEST_RUN_GROUP_ID, TEST_ID, TEST_RUN_ID, RUN_START, " &
                    "RUN_END, IS_SUCCESSFULL_RUN, NUM_OF_RETURNED_ROWS, QUERY, OUT_QUERY_STATUS,ORA_ERROR_MESSAGE)" &
                    "VALUES (:TEST_RUN_GROUP_ID, :TEST_ID,:TEST_RUN_ID, TO_TIMESTAMP(:RUN_START, 'YYYY-MM-DD HH24:MI:SS:FF'), " &
                    "TO_TIMESTAMP(:RUN_END, 'YYYY-MM-DD HH24:MI:SS:FF'), :IS_SUCCESSFULL_RUN,:NUM_OF_RETURNED_ROWS, :QUERY, :OUT_QUERY_STATUS,:ORA_ERROR_MESSAGE)"
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("TEST_RUN_GROUP_ID", OracleDbType.Int64).Direction = System.Data.ParameterDirection.Input
                    cmd.Parameters("TEST_RUN_GROUP_ID").Value = testGroupNumber
                    cmd.Parameters.Add("TEST_ID", OracleDbType.Int64).Direction = System.Data.ParameterDirection.Input
                    cmd.Parameters("TEST_ID").Value = TestID
                    cmd.Parameters.Add("TEST_RUN_ID", OracleDbType.Int64).Direction = System.Data.ParameterDirection.Input
                    cmd.Parameters("TEST_RUN_ID").Value = runNumber
                    cmd.Parameters.Add("RUN_START", OracleDbType.Varchar2, 50).Direction = System.Data.ParameterDirection.Input
                    cmd.Parameters("RUN_START").Value = queryRunStartText
                    cmd.Parameters.Add("RUN_END", OracleDbType.Varchar2, 50).Direction = System.Data.ParameterDirection.Input
                    cmd.Parameters("RUN_END").Value = queryRunEndText
                    cmd.Parameters.Add("IS_SUCCESSFULL_RUN", OracleDbType.Int64).Direction = System.Data.ParameterDirection.Input
                    cmd.Parameters("IS_SUCCESSFULL_RUN").Value = isRunSuccess
                    cmd.Parameters.Add("NUM_OF_RETURNED_ROWS", OracleDbType.Int64).Direction = System.Data.ParameterDirection.Input
                    cmd.Parameters("NUM_OF_RETURNED_ROWS").Value = IIf(numRows = -1, DBNull.Value, numRows)
                    cmd.Parameters.Add("QUERY", OracleDbType.Varchar2, 4000).Direction = System.Data.ParameterDirection.Input
                    cmd.Parameters("QUERY").Value = queryText
                    ' The Integer status is bound as Varchar2 text.
                    cmd.Parameters.Add("OUT_QUERY_STATUS", OracleDbType.Varchar2).Direction = System.Data.ParameterDirection.Input
                    cmd.Parameters("OUT_QUERY_STATUS").Value = queryStatus
                    cmd.Parameters.Add("ORA_ERROR_MESSAGE", OracleDbType.Varchar2, 4000).Direction = System.Data.ParameterDirection.Input
                    ' Nothing on success, so a successful run stores no error message.
                    cmd.Parameters("ORA_ERROR_MESSAGE").Value = errorText
                    cmd.ExecuteNonQuery()
                    resultsConnection.Close()
                End Using
            End Using
            testArgConnection.Close()
            Invoke(New MethodInvoker(Sub()
            _testProgressForm.txTestProgressText.Text = "Refreshing statistics"
            _testProgressForm.txTestProgressText.Refresh()
            End Sub))
            ' Rebuilds "YYYY-MM-DD hh:mi:ss:ffffff" as "YYYYMMDD hh:mi:ss.ffffff" by fixed
            ' positions: year 0-3, month 5-6, day 8-9, hour 11-12, minute 14-15, second 17-18, and
            ' the first six fraction digits 20-25. The text must be at least 26 characters; extra
            ' fraction digits are dropped.
            Dim timestampFix = queryRunStartText.Substring(0, 4) & queryRunStartText.Substring(5, 2) & queryRunStartText.Substring(8, 2) & " " & queryRunStartText.Substring(11, 2) & ":" & queryRunStartText.Substring(14, 2) & ":" & queryRunStartText.Substring(17, 2) & "." & queryRunStartText.Substring(20, 6)
            Dim dateProcStart As Date = Date.ParseExact(timestampFix, "yyyyMMdd HH:mm:ss.ffffff", Nothing)
            timestampFix = queryRunEndText.Substring(0, 4) & queryRunEndText.Substring(5, 2) & queryRunEndText.Substring(8, 2) & " " & queryRunEndText.Substring(11, 2) & ":" & queryRunEndText.Substring(14, 2) & ":" & queryRunEndText.Substring(17, 2) & "." & queryRunEndText.Substring(20, 6)
            Dim dateProcEnd As Date = Date.ParseExact(timestampFix, "yyyyMMdd HH:mm:ss.ffffff", Nothing)
            Dim timeSpent As TimeSpan = dateProcEnd.Subtract(dateProcStart)
            ' CInt rounds to whole milliseconds; for example, 1234.6 ms becomes 1235, shown below
            ' as 1.235 s.
            Dim miliSeconds As Integer = CInt(timeSpent.TotalMilliseconds)
            Invoke(New MethodInvoker(Sub()
            _testProgressForm.txNumOfTests.Text = runNumber
            If isRunSuccess = 0 Then

                ' Counts failures, and the error tooltip always shows the most recent failing
                ' query.
                _testProgressForm.txNumOfErrors.Text = Integer.Parse(_testProgressForm.txNumOfErrors.Text) + 1
                _testProgressForm.ToolTipErrorQuery.SetToolTip(_testProgressForm.pbErrorQuery, queryText)
            End If
            ' txMinDur and txMaxDur must already hold numbers that Double.Parse accepts. The
            ' longest-query tooltip follows each new maximum.
            If Double.Parse(_testProgressForm.txMinDur.Text) > miliSeconds / 1000 Then
                _testProgressForm.txMinDur.Text = miliSeconds / 1000
            End If
            If Double.Parse(_testProgressForm.txMaxDur.Text) < miliSeconds / 1000 Then
                _testProgressForm.txMaxDur.Text = miliSeconds / 1000
                _testProgressForm.ToolTipLongestQuery.SetToolTip(_testProgressForm.pbLongestQuery, queryText)
            End If
            End Sub))
            ' The running total in seconds feeds the average and the final total.
            sumExecutionTime = sumExecutionTime + (miliSeconds / 1000)
            ' Run n is stored at index n-1.
            testrunTimeArray(runNumber - 1) = miliSeconds / 1000
            ' Cancellation is checked only after a run is saved, so completed runs stay recorded.
            ' Jumping to Finish skips the final average, median and total.
            If testRunWorker.CancellationPending Then
                e.Cancel = True
                GoTo Finish

            End If
            Invoke(New MethodInvoker(Sub()
            txTestResultProgressBar.Text = runNumber.ToString & " / " & numOfRuns.ToString
            End Sub))
            ' ReportProgress takes an Integer percentage, so the Double is rounded. For example,
            ' run 3 of 8 gives 37.5, which becomes 38, with state "3/1.235" for a 1.235 s run.
            testRunWorker.ReportProgress((runNumber / numOfRuns) * 100, CStr(runNumber) + "/" + CStr(miliSeconds / 1000))
            ' timeSpent and miliSeconds are reused here for the time since the last average
            ' refresh.
            timeSpent = DateTime.Now.Subtract(lastReport)
            miliSeconds = CInt(timeSpent.TotalMilliseconds)

            If miliSeconds / 1000 > 0.5 Then
                lastReport = Date.Now
                Invoke(New MethodInvoker(Sub()
                ' The average so far is rounded to 3 decimals, with halves rounded away from zero.
                _testProgressForm.txAvgDur.Text = Decimal.Round(sumExecutionTime / (runNumber), 3, MidpointRounding.AwayFromZero)
                _testProgressForm.txAvgDur.Refresh()
                End Sub))
            End If

        End While
        ' runNumber now equals the number of runs executed.
        Invoke(New MethodInvoker(Sub()
        ' The final average is computed once the loop ends without cancellation.
        _testProgressForm.txAvgDur.Text = Decimal.Round(sumExecutionTime / (runNumber), 3, MidpointRounding.AwayFromZero)
        _testProgressForm.txAvgDur.Refresh()


        ' For 4 runs the array has 5 slots, so after sorting the value at index 5 \ 2 = 2 is shown
        ' as the median.
        Array.Sort(testrunTimeArray)
        ' The \ operator is already integer division, so Floor leaves the value unchanged.
        Dim middleElementOfSortedArray As Integer = Convert.ToInt32(Math.Floor(testrunTimeArray.Length \ 2))
        Dim MedianValue As Double = testrunTimeArray(middleElementOfSortedArray)
        _testProgressForm.txMedianDur.Text = MedianValue
        ' The total duration of all runs is shown in seconds, rounded to 4 decimals.
        _testProgressForm.txTotalDur.Text = Math.Round(sumExecutionTime, 4, MidpointRounding.AwayFromZero)
        End Sub))
' Reached after the loop, on cancellation, or from a failed argument insert. It re-enables the
' execute button in all cases.
Finish:
        Invoke(New MethodInvoker(Sub()
        btProcTesterExecuteTest.Enabled = True
        _testProgressForm.txTestProgressText.Text = "Finished!"
        _testProgressForm.txTestProgressText.Refresh()
        End Sub))
    End Sub

End Class
