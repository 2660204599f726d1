Imports System.Text.RegularExpressions
Imports DeployManager

Public Class ProcedureTestsTests

    Private Const Repo As String = ProgramHarness.RepoConnection
    ''' <summary>
    ''' Callers append a WHERE or ORDER BY, hence the trailing space; the column order, from name,
    ''' success, status, rows and error to query, is the order of the '|'-joined strings asserted
    ''' below.
    ''' </summary>
    Private Const RunsSql As String = "SELECT c.OBJECT_NAME, r.IS_SUCCESSFULL_RUN, r.OUT_QUERY_STATUS, r.NUM_OF_RETURNED_ROWS, r.ORA_ERROR_MESSAGE, r.QUERY FROM DBMAN_PROC_TEST_RUNS r JOIN DBMAN_PROC_TEST_CONFIG c ON c.TEST_ID = r.TEST_ID "
    ' Names of different lengths make P_BOTH's count, and so its duration, differ by customer.
    Private Shared ReadOnly DevObjects() As String = {
        "CREATE TABLE CUSTOMERS (NAME VARCHAR2(20), CITY VARCHAR2(20))",
        "INSERT INTO CUSTOMERS SELECT 'A', 'A-c' FROM DUAL UNION ALL SELECT 'BB', 'BB-c' FROM DUAL UNION ALL SELECT 'CCCC', 'CCCC-c' FROM DUAL UNION ALL SELECT 'DDDDDDDD', 'DDDDDDDD-c' FROM DUAL",
        "CREATE OR REPLACE PACKAGE PKG_T AS PROCEDURE P_BOTH(P_CUSTOMER IN VARCHAR2, P_STATUS OUT NUMBER, P_REZ OUT SYS_REFCURSOR); PROCEDURE P_PAIR(P_NAME IN VARCHAR2, P_CITY IN VARCHAR2, P_REZ OUT SYS_REFCURSOR);" &
        "PROCEDURE P_STAT(P_STATUS OUT NUMBER); PROCEDURE P_CUR(P_REZ OUT SYS_REFCURSOR); PROCEDURE P_NONE; PROCEDURE P_FAIL(P_STATUS OUT NUMBER, P_REZ OUT SYS_REFCURSOR); PROCEDURE P_NULL(P_STATUS OUT NUMBER, P_REZ OUT SYS_REFCURSOR); END PKG_T;",
        "CREATE OR REPLACE PACKAGE BODY PKG_T AS " &
        "PROCEDURE P_BOTH(P_CUSTOMER IN VARCHAR2, P_STATUS OUT NUMBER, P_REZ OUT SYS_REFCURSOR) IS BEGIN SELECT COUNT(*) INTO P_STATUS FROM CUSTOMERS a, CUSTOMERS b, CUSTOMERS c, CUSTOMERS d, CUSTOMERS e, CUSTOMERS f WHERE LENGTH(a.NAME) <= LENGTH(P_CUSTOMER); OPEN P_REZ FOR SELECT CITY FROM CUSTOMERS WHERE NAME = P_CUSTOMER; END;" &
        "PROCEDURE P_PAIR(P_NAME IN VARCHAR2, P_CITY IN VARCHAR2, P_REZ OUT SYS_REFCURSOR) IS BEGIN OPEN P_REZ FOR SELECT NAME FROM CUSTOMERS WHERE NAME = P_NAME AND CITY = P_CITY; END;" &
        "PROCEDURE P_STAT(P_STATUS OUT NUMBER) IS BEGIN SELECT COUNT(*) INTO P_STATUS FROM CUSTOMERS; END;" &
        "PROCEDURE P_CUR(P_REZ OUT SYS_REFCURSOR) IS BEGIN OPEN P_REZ FOR SELECT NAME FROM CUSTOMERS; END;" &
        "PROCEDURE P_NONE IS BEGIN UPDATE CUSTOMERS SET CITY = CITY; END;" &
        "PROCEDURE P_FAIL(P_STATUS OUT NUMBER, P_REZ OUT SYS_REFCURSOR) IS BEGIN SELECT COUNT(*) INTO P_STATUS FROM CUSTOMERS WHERE NAME = 'none' GROUP BY NAME; OPEN P_REZ FOR SELECT NAME FROM CUSTOMERS; END;" &
        "PROCEDURE P_NULL(P_STATUS OUT NUMBER, P_REZ OUT SYS_REFCURSOR) IS BEGIN OPEN P_REZ FOR SELECT NAME FROM CUSTOMERS; END; END PKG_T;"}

    ' The DEV environment with the package, loaded as the source.
    Private Shared Function Start(ByVal h As ProgramHarness) As Form1
        ' Adds DEV, creates the table, its four rows and PKG_T in the DEV schema, then refreshes
        ' so the loaded project includes them, waiting for both the load and the comparison.
        Dim main As Form1 = h.StartProgram()
        h.AddEnvironment(1, "DEV", 1)
        For Each s In DevObjects
            h.Query("Data Source=DEV;User ID=APP;Password=app", s)
        Next
        h.ClickAndLoad(main, main.imDeployManagerButtonRefresh)
        Return main
    End Function

    ' A stored test of a PKG_T procedure, opened in the tester with its arguments read from the database.
    Private Shared Sub OpenTest(ByVal h As ProgramHarness, ByVal main As Form1, ByVal proc As String, ByVal status As Object, ByVal cursor As Object, ByVal runs As Integer)
        ' TEST_ID is COUNT(*) + 1, so successive calls in one test get 1, 2, 3 and so on; status
        ' and cursor may be DBNull for a procedure without such an argument.
        h.Query(Repo, "INSERT INTO DBMAN_PROC_TEST_CONFIG (TEST_ID, ENVIRONMENT_ID, OWNER, OBJECT_NAME, PACKAGE_NAME, PERC_OF_TEST_ARGS, NUM_OF_EXECUTION_RUNS, OUT_STATUS_ARGUMENT, OUT_CURSOR_ARGUMENT) SELECT COUNT(*) + 1, 1, 'APP', :1, 'PKG_T', 100, :2, :3, :4 FROM DBMAN_PROC_TEST_CONFIG", proc, runs, status, cursor)
        ' Selecting another view first makes the tester's Checked change again on every call, so
        ' OpenTest also works when the tester is already shown.
        main.rbDatabase.Checked = True
        main.rbProcedureTester.Checked = True
        main.sDataGridTestConfig.CurrentCell = main.sDataGridTestConfig(1, 0)
        ProgramHarness.Click(main.bttestOverwriteParam)
    End Sub

    Private Shared Function Execute(ByVal h As ProgramHarness, ByVal main As Form1) As DeployManagerTestProgressResults
        ' Each execution opens its own progress window, so the newest open one belongs to this
        ' run.
        ProgramHarness.Click(main.btProcTesterExecuteTest)
        h.WaitFor(Function() Not main.testRunWorker.IsBusy)
        Return Application.OpenForms.OfType(Of DeployManagerTestProgressResults).Last()
    End Function

    Private Shared Function Rows(ByVal h As ProgramHarness, ByVal sql As String, ParamArray values() As Object) As String()
        ' Each row becomes its fields joined by '|', and DBNull joins as an empty string, so
        ' GROUP_ID 1, a null default, the query and 10 runs read "1||SELECT NAME FROM
        ' CUSTOMERS|10".
        Return h.Query(Repo, sql, values).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray()
    End Function

    <Fact>
    Public Sub CreateTestFromCheckedPackageSavesProcedureAndArguments()
        Using h As New ProgramHarness
            Dim main As Form1 = Start(h)
            main.TreeViewDatabase.Nodes(0).Nodes(0).Checked = True
            h.OnDialog(Of DeployManagerNewTestProcedureList)(Sub(d)
                                                                 Dim grid = d.sDataGridCreateTestProcedures
                                                                 ' P_BOTH's row is found by OBJECT_NAME, so the test
                                                                 ' does not depend on the order of the procedure
                                                                 ' list.
                                                                 Dim row = grid.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells("OBJECT_NAME").Value = "P_BOTH").Index
                                                                 ProgramHarness.DoubleClickCell(grid, grid.Columns(0).Name, row)
                                                             End Sub)
            ProgramHarness.Click(main.btDeployManagerCreateTest)
            ' One config row, with the OUT NUMBER and the SYS_REFCURSOR argument recognised as
            ' status and cursor, in environment 1.
            Assert.Equal({"APP|PKG_T|P_BOTH|P_STATUS|P_REZ|1"}, Rows(h, "SELECT OWNER, PACKAGE_NAME, OBJECT_NAME, OUT_STATUS_ARGUMENT, OUT_CURSOR_ARGUMENT, ENVIRONMENT_ID FROM DBMAN_PROC_TEST_CONFIG"))
            ' SYS_REFCURSOR is stored with data type REF CURSOR, and positions follow the
            ' declaration order.
            Assert.Equal({"P_CUSTOMER|1|VARCHAR2|IN", "P_STATUS|2|NUMBER|OUT", "P_REZ|3|REF CURSOR|OUT"}, Rows(h, "SELECT ARGUMENT_NAME, POSITION, DATA_TYPE, IN_OUT FROM DBMAN_PROC_ARG_DEFINITION ORDER BY POSITION"))
            Assert.True(main.rbProcedureTester.Checked)
            Assert.Equal("P_BOTH", main.sDataGridTestConfig("OBJECT_NAME", 0).Value)
        End Using
    End Sub

    <Fact>
    Public Sub TesterEditsSavesAndExecutesTimedTestWithStatisticsChartAndCancel()
        Using h As New ProgramHarness
            Dim main As Form1 = Start(h)
            OpenTest(h, main, "P_BOTH", "P_STATUS", "P_REZ", 5)
            Dim args = main.sDataGridTestConfigChild
            Assert.Equal({"P_CUSTOMER", "P_STATUS", "P_REZ"}, args.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("ARGUMENT_NAME").Value))
            ' Created with 5 runs, but edited to 10 in the grid, and the saved value must be 10.
            main.sDataGridTestConfig("NUM_OF_EXECUTION_RUNS", 0).Value = 10
            ' Saved below while the row is still in edit.
            ' A query gets group 1; Delete clears a cell.
            args("QUERY_VALUE", 0).Value = "SELECT NAME FROM CUSTOMERS"
            args("DEFAULT_VALUE", 0).Value = "x"
            args.CurrentCell = args("DEFAULT_VALUE", 0)
            ' Delete on the current cell clears the "x" just typed, so the saved default is null
            ' while the query stays.
            ProgramHarness.Raise(args, "OnKeyDown", New KeyEventArgs(Keys.Delete))
            ProgramHarness.Click(main.SaveTestChanges)
            Assert.Equal({"1||SELECT NAME FROM CUSTOMERS|10"}, Rows(h, "SELECT d.GROUP_ID, d.DEFAULT_VALUE, d.QUERY_VALUE, c.NUM_OF_EXECUTION_RUNS FROM DBMAN_PROC_ARG_DEFINITION d JOIN DBMAN_PROC_TEST_CONFIG c ON c.TEST_ID = d.TEST_ID WHERE d.POSITION = 1"))

            Dim progress = Execute(h, main)
            Dim stored = h.Query(Repo, "SELECT QUERY, IS_SUCCESSFULL_RUN, OUT_QUERY_STATUS, RUN_START, RUN_END FROM DBMAN_PROC_TEST_RUNS ORDER BY TEST_RUN_ID").Rows.Cast(Of DataRow).ToList()
            Assert.Equal(10, stored.Count)
            For Each r In stored
                ' Only P_CUSTOMER is inlined as a literal; the status and cursor are bind
                ' variables, so the name is read back from the stored call text.
                Dim name = Regex.Match(r("QUERY"), "^BEGIN APP\.PKG_T\.P_BOTH\(P_CUSTOMER => '(\w+)', P_STATUS => :P_STATUS, P_REZ => :P_REZULTAT\); END;$").Groups(1).Value
                ' P_BOTH's count is a cross join of six CUSTOMERS copies where only one copy is
                ' filtered: 4^5 = 1024 times the names no longer than the customer, so 'BB' gives
                ' 2 × 1024 = 2048 and 'DDDDDDDD' gives 4096, stored with success 1.
                Assert.Equal("1 " & Math.Pow(4, 5) * "A BB CCCC DDDDDDDD".Split(" "c).Count(Function(n) n.Length <= name.Length), r("IS_SUCCESSFULL_RUN") & " " & r("OUT_QUERY_STATUS"))
            Next
            ' Statistics of the durations as the progress window rounds them (ms), the median taken from the sorted times.
            Dim times = stored.Select(Function(r) CInt(CType(r("RUN_END") - r("RUN_START"), TimeSpan).TotalMilliseconds) / 1000).ToList()
            ' With the added 0 there are 11 values, and index 11 \ 2 = 5 is, after the 0 at index
            ' 0, the fifth smallest of the ten times.
            Dim sorted = times.Concat({0.0}).OrderBy(Function(t) t).ToArray()
            ' No run fails, so the error count is 0; the total is rounded to four places before it
            ' is compared.
            Assert.Equal({"10", "0", CStr(times.Min()), CStr(times.Max()), CStr(sorted(sorted.Length \ 2)), CStr(Math.Round(times.Sum(), 4)), "Finished!"},
                         {progress.txNumOfTests.Text, progress.txNumOfErrors.Text, progress.txMinDur.Text, progress.txMaxDur.Text, progress.txMedianDur.Text, progress.txTotalDur.Text, progress.txTestProgressText.Text})
            ' The chart has one point per run.
            Assert.Equal(10, progress.Chart1.Series(0).Points.Count)
            Assert.Equal("Completed!", main.txTestResultProgressBar.Text)

            ' Cancel stops a longer test; the runs done so far stay stored.
            main.sDataGridTestConfig("NUM_OF_EXECUTION_RUNS", 0).Value = 3000
            ProgramHarness.Click(main.btProcTesterExecuteTest)
            ' The earlier 10 runs are still stored, so more than 100 rows means that over 90 of
            ' the new runs are done.
            h.WaitFor(Function() h.Query(Repo, "SELECT * FROM DBMAN_PROC_TEST_RUNS").Rows.Count > 100)
            ' A second click during the run starts nothing.
            ProgramHarness.Click(main.btProcTesterExecuteTest)
            ' One window from the first execution and one from this one; the second click added
            ' none.
            Assert.Equal(2, Application.OpenForms.OfType(Of DeployManagerTestProgressResults).Count())
            ProgramHarness.Click(main.btTestExecutionCancel)
            h.WaitFor(Function() Not main.testRunWorker.IsBusy)
            Assert.Equal("Cancelled!", main.txTestResultProgressBar.Text)
            progress = Application.OpenForms.OfType(Of DeployManagerTestProgressResults).Last()
            ' At least 11 tests and fewer than 3000 shows that the run was cancelled part-way, not
            ' before it started or after it ended.
            Assert.InRange(CInt(progress.txNumOfTests.Text), 11, 2999)
            ' The window's group number selects this run's rows, which must number exactly the
            ' tests it reports.
            Assert.Equal(CInt(progress.txNumOfTests.Text), h.Query(Repo, "SELECT * FROM DBMAN_PROC_TEST_RUNS WHERE TEST_RUN_GROUP_ID = :1", CLng(progress.txTestGroupNumber.Text)).Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub GroupArgumentsTakeQueryColumnsInOrderAndQueryRepeatsForMoreRuns()
        Using h As New ProgramHarness
            Dim main As Form1 = Start(h)
            OpenTest(h, main, "P_PAIR", DBNull.Value, "P_REZ", 6)
            ' The query is stored on the group's first argument only; the tester shows it on the whole group.
            h.Query(Repo, "UPDATE DBMAN_PROC_ARG_DEFINITION SET GROUP_ID = 1, QUERY_VALUE = DECODE(POSITION, 1, 'SELECT NAME, CITY FROM CUSTOMERS') WHERE POSITION < 3")
            ' The tester is reopened so that it reads the definitions changed directly in the
            ' repository.
            main.rbDatabase.Checked = True
            main.rbProcedureTester.Checked = True
            ' With the row count fetched from the cursor, each run stores NUM_OF_RETURNED_ROWS,
            ' which is 1 here.
            main.chkFetchOutputCursorRowCount.Checked = True
            Execute(h, main)
            ' 6 runs from a 4-row query: two passes, argument rows 1 to 8.
            Assert.Equal({"P_CITY|8|1|8", "P_NAME|8|1|8"}, Rows(h, "SELECT ARGUMENT_NAME, COUNT(*), MIN(TEST_RUN_ID), MAX(TEST_RUN_ID) FROM DBMAN_PROC_TEST_RUN_PARAM_PREP GROUP BY ARGUMENT_NAME ORDER BY 1"))
            Dim runs = Rows(h, RunsSql & "ORDER BY r.TEST_RUN_ID")
            Assert.Equal(6, runs.Length)
            ' Each run gets a name with its own city, and so finds one row.
            Assert.All(runs, Sub(r) Assert.Matches("^P_PAIR\|1\|0\|1\|\|BEGIN APP\.PKG_T\.P_PAIR\(P_NAME => '(\w+)', P_CITY => '\1-c', P_REZ => :P_REZULTAT\); END;$", r))
        End Using
    End Sub

    <Fact>
    Public Sub TesterLoadsWhenTheTrialLimitLeavesTestsWithArgumentsOut()
        Using h As New ProgramHarness
            Dim main As Form1 = Start(h)
            For i = 1 To 20
                ' Twenty tests, each with one argument definition, which is more than the trial
                ' lets the tester load.
                h.Query(Repo, "INSERT INTO DBMAN_PROC_TEST_CONFIG (TEST_ID, ENVIRONMENT_ID, OWNER, OBJECT_NAME, PACKAGE_NAME) VALUES (:1, 1, 'APP', 'P_STAT', 'PKG_T')", i)
                h.Query(Repo, "INSERT INTO DBMAN_PROC_ARG_DEFINITION (TEST_ID, ARGUMENT_NAME, POSITION) VALUES (:1, 'P_STATUS', 1)", i)
            Next
            main.rbProcedureTester.Checked = True
            ' Definitions of tests left out by the limit must not cause an error box while the
            ' tester loads.
            Assert.DoesNotContain(h.Messages, Function(m) m.StartsWith("Error"))
            ' 19 of the 20 tests are shown, and the selected one shows its single argument.
            Assert.Equal(19, main.sDataGridTestConfig.Rows.Count)
            Assert.Equal(1, main.sDataGridTestConfigChild.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub CallShapesStoreStatusRowCountAndErrors()
        Using h As New ProgramHarness
            Dim main As Form1 = Start(h)
            ' Counting cursor rows fills the row-count column for the procedures that return a
            ' cursor.
            main.chkFetchOutputCursorRowCount.Checked = True
            ' P_NULL leaves its status null: the run is stored as failed, its rows still counted.
            For Each t In {"P_STAT P_STATUS -", "P_NONE - -", "P_FAIL P_STATUS P_REZ", "P_CUR - P_REZ", "P_NULL P_STATUS P_REZ"}
                ' "-" becomes DBNull, so "P_NONE - -" stores a test with neither a status nor a
                ' cursor argument.
                Dim a = t.Split(" "c).Select(Function(v) If(v = "-", DBNull.Value, v)).ToArray()
                ' The five tests get TEST_IDs 1 to 5 in loop order, with two runs each.
                OpenTest(h, main, a(0), a(1), a(2), 2)
                Execute(h, main)
            Next
            ' The third progress window belongs to P_FAIL, and both of its runs fail.
            Assert.Equal("2", Application.OpenForms.OfType(Of DeployManagerTestProgressResults).ElementAt(2).txNumOfErrors.Text)
            ' Run id 1 of each test, with the query text cut off after the last '|': P_STAT's
            ' count of 4, P_FAIL's empty GROUP BY raising no data found, and P_NULL failed yet
            ' counting 4 cursor rows.
            Assert.Equal({"P_STAT|1|4|0|", "P_NONE|1|0|0|", "P_FAIL|0|0||ORA-01403: no data found", "P_CUR|1|0|4|", "P_NULL|0|0|4|"}, Rows(h, RunsSql & "WHERE r.TEST_RUN_ID = 1 ORDER BY r.TEST_ID").Select(Function(r) r.Substring(0, r.LastIndexOf("|"))))
        End Using
    End Sub

End Class
