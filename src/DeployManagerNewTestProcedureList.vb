' Lists the procedures of an owner's package or standalone object, read from the Oracle catalog of
' a source database, and turns the one the user double-clicks into a stored test definition in a
' second database. The constructor only stores settings. fnGetProcedureList must run first,
' because it fills the shared sProcedureArguments dataset that the double-click handler later
' filters by overload rank. The grid shows one row per procedure. A double-click writes one
' configuration row plus one argument row per catalog argument in a single transaction, then
' closes the form.
Imports Oracle.ManagedDataAccess.Client

Public Class DeployManagerNewTestProcedureList

    ''' <summary>
    ''' Database that receives the new test rows. The catalog query runs against
    ''' sSourceConnectionString instead.
    ''' </summary>
    Private sConnectionString As String
    Private sSourceConnectionString As String
    ''' <summary>
    ''' Compared with "PACKAGE" to decide whether sObjectName is bound as the package name or as the
    ''' procedure name.
    ''' </summary>
    Private sObjectType As String
    Private sObjectName As String
    Private sOwnerName As String
    ''' <summary>
    ''' Holds every argument row of every matched overload. It is filled by fnGetProcedureList and
    ''' read again by the double-click handler, so it is Nothing until that function has run.
    ''' </summary>
    Private sProcedureArguments As DataSet
    Private rsEnvironmentid As Long
    ''' <summary>
    ''' These three settings are only copied unchanged into the new DBMAN_PROC_TEST_CONFIG row; as
    ''' Int16 they cannot exceed 32767.
    ''' </summary>
    Private rsPercOfTestArgs As Int16
    Private rsNumOfExecutionRuns As Int16
    Private rsAbortTestAfterSec As Int16

    ''' <summary>
    ''' Only stores its arguments; no connection is opened until fnGetProcedureList or a
    ''' double-click.
    ''' </summary>
    Public Sub New(ByVal vENVIRONMENT_ID As Long, ByVal vPERC_OF_TEST_ARGS As Int16, ByVal vNUM_OF_EXECUTION_RUNS As Int16, ByVal vABORT_TEST_AFTER_SEC As Int16,
                    ByVal conConnectionString As String, ByVal conSourceConnectionString As String, ByVal owner_name As String,
                    ByVal object_type As String, ByVal object_name As String)

        sSourceConnectionString = conSourceConnectionString
        sConnectionString = conConnectionString
        sObjectType = object_type
        sObjectName = object_name
        sOwnerName = owner_name
        rsEnvironmentid = vENVIRONMENT_ID
        rsPercOfTestArgs = vPERC_OF_TEST_ARGS
        rsNumOfExecutionRuns = vNUM_OF_EXECUTION_RUNS
        rsAbortTestAfterSec = vABORT_TEST_AFTER_SEC

    End Sub

    ''' <summary>
    ''' Returns 1 when the catalog query found arguments and the grid was bound, and 0 after showing
    ''' a message when it found none.
    ''' </summary>
    Public Function fnGetProcedureList(ByVal OBJECT_ROWN As Int16) As Int16

        InitializeComponent()

        Using sConnectionSource As New OracleConnection

            sConnectionSource.ConnectionString = sSourceConnectionString

            sConnectionSource.Open()

            sProcedureArguments = New DataSet

            Using sSelCmd As New OracleCommand

                sSelCmd.Connection = sConnectionSource

                sSelCmd.BindByName = True

                sSelCmd.CommandType = CommandType.Text

                ' One row per argument at DATA_LEVEL 0, so nested fields of composite types are
                ' left out. Window columns repeat per-overload facts on every row. For example,
                ' arguments P_ID at position 1 and P_NAME at position 2 give ARGUMENT_LIST "P_ID,
                ' P_NAME". OUT_STATUS_ARGUMENT and OUT_CURSOR_ARGUMENT take the largest name among
                ' non-cursor and cursor OUT arguments, or NULL when there are none.
                sSelCmd.CommandText = "
Select
arg.*
from
(
	Select/* +RULE */
        arg.OWNER,
		arg.PACKAGE_NAME,
		arg.OBJECT_NAME,
		LISTAGG(arg.ARGUMENT_NAME, ', ') WITHIN GROUP (ORDER BY arg.POSITION ASC) OVER (PARTITION BY arg.OBJECT_ID, arg.OBJECT_NAME, arg.OVERLOAD ) as ARGUMENT_LIST,		
        arg.OBJECT_ID,
	--	TEST_ID as TEST_ID, 
		arg.ARGUMENT_NAME, 
		arg.POSITION, 
		NVL(arg.TYPE_NAME,arg.DATA_TYPE) AS DATA_TYPE, 
		arg.IN_OUT,	
		CAST(NULL AS NUMBER) AS IS_REQUIRED, 
		Case 
			WHEN arg.ARGUMENT_NAME = 'P_PAGE' THEN '1'
			WHEN arg.ARGUMENT_NAME = 'P_PAGE_SIZE' THEN '10'
			Else CAST(NULL As VARCHAR2(500)) 
		End As DEFAULT_VALUE,
		CAST(NULL AS NUMBER) AS GROUP_ID,
		CAST(NULL AS VARCHAR2(1000)) AS QUERY_VALUE,
		arg.OVERLOAD,
        MAX(case when arg.IN_OUT='OUT' and arg.DATA_TYPE NOT LIKE '%CURSOR%' THEN arg.ARGUMENT_NAME END) over(partition by arg.OBJECT_ID, arg.OBJECT_NAME, arg.OVERLOAD) as OUT_STATUS_ARGUMENT,
        MAX(case when arg.IN_OUT='OUT' and arg.DATA_TYPE LIKE '%CURSOR%' THEN arg.ARGUMENT_NAME END) over(partition by arg.OBJECT_ID, arg.OBJECT_NAME, arg.OVERLOAD) as OUT_CURSOR_ARGUMENT,
        dense_rank() OVER (ORDER BY arg.OBJECT_ID, arg.OBJECT_NAME, arg.OVERLOAD) AS rank,
		ROW_NUMBER() OVER (PARTITION BY arg.OBJECT_ID, arg.OBJECT_NAME ORDER BY arg.OVERLOAD,arg.POSITION) AS object_rown
		--select *
	FROM 
		all_arguments arg
		INNER JOIN all_objects o ON o.OBJECT_ID = arg.OBJECT_ID And o.OBJECT_TYPE = :OBJECT_TYPE
	WHERE
	    arg.OWNER = :OWNER 
	    And NVL(arg.PACKAGE_NAME,'-') = NVL(:PACKAGE_NAME,'-') 
	    And (arg.OBJECT_NAME = :OBJECT_NAME OR :OBJECT_NAME is null)
	    AND arg.DATA_LEVEL = 0
)arg
ORDER BY OBJECT_ID, OBJECT_NAME, OVERLOAD, POSITION
"

                sSelCmd.Parameters.Add("OBJECT_TYPE", OracleDbType.Varchar2, 50).Value = sObjectType

                sSelCmd.Parameters.Add("OWNER", OracleDbType.Varchar2, 50).Value = sOwnerName

                ' For a package, the name filters PACKAGE_NAME and OBJECT_NAME is NULL, so every
                ' procedure in the package matches. Otherwise PACKAGE_NAME is NULL, which NVL
                ' turns into '-' so only standalone objects match, and a NULL sObjectName matches
                ' all of them for the owner.
                sSelCmd.Parameters.Add("PACKAGE_NAME", OracleDbType.Varchar2, 50).Value = IIf(sObjectType = "PACKAGE", sObjectName, DBNull.Value)
                sSelCmd.Parameters.Add("OBJECT_NAME", OracleDbType.Varchar2, 50).Value = IIf(sObjectType = "PACKAGE", DBNull.Value, sObjectName)
                sSelCmd.Parameters.Add("OBJECT_ROWN", OracleDbType.Int16).Value = OBJECT_ROWN

                Using sSelAdapter As New OracleDataAdapter(sSelCmd)

                    sSelAdapter.Fill(sProcedureArguments)

                End Using

            End Using

        End Using

        ' ROW_NUMBER is partitioned by OBJECT_ID and OBJECT_NAME only, so one row per procedure
        ' name survives. For a procedure with overloads 1 and 2 of three arguments each, rows are
        ' numbered 1 to 6 by overload then position, and only overload 1's first argument is kept.
        ' Its rank later decides which overload's arguments are saved.
        Dim sFirstRows As EnumerableRowCollection(Of DataRow) = sProcedureArguments.Tables(0).AsEnumerable.
            Where(Function(row) row.Item("object_rown") = 1).
            Select(Function(row) row)

        Dim sDataTable As DataTable

        ' CopyToDataTable throws on an empty sequence. It is safe here because any non-empty
        ' result has at least one row numbered 1.
        If sProcedureArguments.Tables(0).Rows.Count > 0 Then 'Checking if data has been returned

            sDataTable = sFirstRows.CopyToDataTable

            Me.sDataGridCreateTestProcedures.DataSource = sDataTable
            sDataGridCreateTestProcedures.RowsDefaultCellStyle.BackColor = Color.WhiteSmoke
            sDataGridCreateTestProcedures.AlternatingRowsDefaultCellStyle.BackColor = Color.Beige

            ' The first four columns are OWNER, PACKAGE_NAME, OBJECT_NAME and ARGUMENT_LIST. The
            ' hidden ones, such as RANK and OVERLOAD, remain readable by name in the double-click
            ' handler.
            For Each Col As DataGridViewColumn In sDataGridCreateTestProcedures.Columns
                If Col.Index > 3 Then
                    Col.Visible = False
                End If
            Next

            sDataGridCreateTestProcedures.Refresh()
            Me.Refresh()

            ' With a single procedure it is preselected so the user only has to double-click it.
            If sDataTable.Rows.Count = 1 Then
                sDataGridCreateTestProcedures.CurrentCell = sDataGridCreateTestProcedures.Rows(0).Cells(0)
                sDataGridCreateTestProcedures.Rows(0).Selected = True
            End If

            Return 1

        Else
            ' Also reached when the owner, name or object type matched nothing in the catalog.
            MsgBox("Could not retrieve procedure information from database or procedure contains no input parameters?")
            Return 0

        End If


    End Function

    ''' <summary>
    ''' Creates the test for the clicked grid row. Needs sProcedureArguments from a previous
    ''' fnGetProcedureList call.
    ''' </summary>
    Private Sub sDataGridCreateTestProcedures_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles sDataGridCreateTestProcedures.CellMouseDoubleClick

        ' A negative row index means the column header was double-clicked.
        If e.RowIndex < 0 Then Exit Sub

        Using sMyMessageBox As New MyMessageBox

            Dim sTEST_ID As Int64

            sMyMessageBox.fnShowMessageNoSleep("Creating test for " & sDataGridCreateTestProcedures("OBJECT_NAME", e.RowIndex).Value, 0)

            Using sConnect As New OracleConnection

                sConnect.ConnectionString = sConnectionString

                sConnect.Open()

                Dim sCommand As OracleCommand = sConnect.CreateCommand

                sCommand.Connection = sConnect

                ' The new TEST_ID links the configuration row to every argument row merged below.
                sCommand.CommandText = "select SEQ_DBMAN_PROC_TEST_CONFIG.NEXTVAL as VTESTID from dual "

                Try
                    ' A sequence number is consumed even if the transaction below is later rolled
                    ' back, so test ids can have gaps.
                    sTEST_ID = Convert.ToInt64(sCommand.ExecuteScalar.ToString)

                Catch ex As Exception

                    MsgBox("Getting sequence value failed with error: " & ex.Message, MsgBoxStyle.Critical, Me.Text)
                    ' Exit Sub inside the Using blocks still disposes the connection and the
                    ' message box.
                    Me.Close()
                    Exit Sub

                End Try


                ' The INSERT below binds only the parameters it adds itself.
                sCommand.Parameters.Clear()

                ' Groups the configuration insert and all argument merges, so a failure leaves
                ' neither behind.
                Dim sTransaction As OracleTransaction = sConnect.BeginTransaction(IsolationLevel.ReadCommitted)

                sCommand.Transaction = sTransaction

                Try

                    With sCommand.Parameters
                        ' BindByName is still false here, so the INSERT binds by position. The
                        ' parameters must be added in the same order as the VALUES placeholders.
                        .Add("TEST_ID", OracleDbType.Int64).Direction = ParameterDirection.Input
                        .Item("TEST_ID").Value = sTEST_ID

                        .Add("ENVIRONMENT_ID", OracleDbType.Int64).Direction = ParameterDirection.Input
                        .Item("ENVIRONMENT_ID").Value = rsEnvironmentid

                        .Add("TEST_DESCRIPTION", OracleDbType.Varchar2, 100).Direction = ParameterDirection.Input
                        ' Bound as Varchar2 of size 100 together with the "New Test " prefix.
                        .Item("TEST_DESCRIPTION").Value = "New Test " & sDataGridCreateTestProcedures("OBJECT_NAME", e.RowIndex).Value

                        .Add("OWNER", OracleDbType.Varchar2, 100).Direction = ParameterDirection.Input
                        .Item("OWNER").Value = sDataGridCreateTestProcedures("OWNER", e.RowIndex).Value

                        .Add("OBJECT_NAME", OracleDbType.Varchar2, 100).Direction = ParameterDirection.Input
                        .Item("OBJECT_NAME").Value = sDataGridCreateTestProcedures("OBJECT_NAME", e.RowIndex).Value

                        .Add("PACKAGE_NAME", OracleDbType.Varchar2, 100).Direction = ParameterDirection.Input
                        .Item("PACKAGE_NAME").Value = sDataGridCreateTestProcedures("PACKAGE_NAME", e.RowIndex).Value

                        .Add("PERC_OF_TEST_ARGS", OracleDbType.Int16).Direction = ParameterDirection.Input
                        .Item("PERC_OF_TEST_ARGS").Value = rsPercOfTestArgs

                        .Add("NUM_OF_EXECUTION_RUNS", OracleDbType.Int16).Direction = ParameterDirection.Input
                        .Item("NUM_OF_EXECUTION_RUNS").Value = rsNumOfExecutionRuns

                        .Add("ABORT_TEST_AFTER_SEC", OracleDbType.Int16).Direction = ParameterDirection.Input
                        .Item("ABORT_TEST_AFTER_SEC").Value = rsAbortTestAfterSec

                        .Add("OVERLOAD", OracleDbType.Varchar2, 40).Direction = ParameterDirection.Input
                        .Item("OVERLOAD").Value = sDataGridCreateTestProcedures("OVERLOAD", e.RowIndex).Value

                        .Add("OUT_STATUS_ARGUMENT", OracleDbType.Varchar2, 40).Direction = ParameterDirection.Input
                        .Item("OUT_STATUS_ARGUMENT").Value = sDataGridCreateTestProcedures("OUT_STATUS_ARGUMENT", e.RowIndex).Value

                        .Add("OUT_CURSOR_ARGUMENT", OracleDbType.Varchar2, 40).Direction = ParameterDirection.Input
                        .Item("OUT_CURSOR_ARGUMENT").Value = sDataGridCreateTestProcedures("OUT_CURSOR_ARGUMENT", e.RowIndex).Value

                    End With

                    sCommand.CommandText =
                    "
                INSERT INTO DBMAN_PROC_TEST_CONFIG (TEST_ID, ENVIRONMENT_ID, TEST_DESCRIPTION, OWNER, OBJECT_NAME, PACKAGE_NAME, PERC_OF_TEST_ARGS, NUM_OF_EXECUTION_RUNS, ABORT_TEST_AFTER_SEC, OVERLOAD, OUT_STATUS_ARGUMENT, OUT_CURSOR_ARGUMENT)
                VALUES(:TEST_ID, :ENVIRONMENT_ID, :TEST_DESCRIPTION, :OWNER, :OBJECT_NAME, :PACKAGE_NAME, :PERC_OF_TEST_ARGS, :NUM_OF_EXECUTION_RUNS, :ABORT_TEST_AFTER_SEC, :OVERLOAD, :OUT_STATUS_ARGUMENT, :OUT_CURSOR_ARGUMENT)"

                    sCommand.ExecuteNonQuery()

                    sMyMessageBox.fnShowMessageNoSleep("Getting procedure arguments...", 0)

                    ' The MERGE parameters are added in a different order from their placeholders,
                    ' for example POSITION after DATA_TYPE, so binding switches to names. The rows
                    ' then chosen are every argument whose dense rank equals the clicked row's
                    ' RANK, which is exactly one object and overload.
                    sCommand.BindByName = True

                    'Need to obtain rank to pick correct overloaded proc
                    Dim sOverloadArguments As DataTable = sProcedureArguments.Tables(0).AsEnumerable.
                            Where(Function(row) row.Item("rank") = sDataGridCreateTestProcedures("RANK", e.RowIndex).Value).
                            Select(Function(row) row).CopyToDataTable

                    'Execute for each argument
                    For Each row As DataRow In sOverloadArguments.Rows

                        ' Each MERGE adds all nine parameters again, so the previous iteration's
                        ' set must be removed first.
                        sCommand.Parameters.Clear()

                        ' Matches an existing argument by TEST_ID and POSITION. A row with a NULL
                        ' ARGUMENT_NAME never satisfies the ON clause and is always inserted.
                        sCommand.CommandText =
                        "MERGE INTO DBMAN_PROC_ARG_DEFINITION e USING (SELECT :TEST_ID AS TEST_ID, :ARGUMENT_NAME AS ARGUMENT_NAME, :POSITION AS POSITION, :DATA_TYPE AS DATA_TYPE, :IN_OUT AS IN_OUT, :IS_REQUIRED AS IS_REQUIRED, :DEFAULT_VALUE AS DEFAULT_VALUE, :GROUP_ID AS GROUP_ID, :QUERY_VALUE as QUERY_VALUE FROM dual )rs 
ON (rs.TEST_ID = e.TEST_ID AND e.POSITION = rs.POSITION and rs.ARGUMENT_NAME is not null and rs.POSITION is not null)
WHEN MATCHED THEN UPDATE SET e.ARGUMENT_NAME = rs.ARGUMENT_NAME,e.DATA_TYPE = rs.DATA_TYPE,e.IN_OUT=rs.IN_OUT,e.IS_REQUIRED=rs.IS_REQUIRED,e.DEFAULT_VALUE=rs.DEFAULT_VALUE,e.GROUP_ID=rs.GROUP_ID,e.QUERY_VALUE=rs.QUERY_VALUE
WHEN NOT MATCHED THEN INSERT (TEST_ID, ARGUMENT_NAME, POSITION, DATA_TYPE, IN_OUT, IS_REQUIRED, DEFAULT_VALUE, GROUP_ID, QUERY_VALUE) 
VALUES (rs.TEST_ID, rs.ARGUMENT_NAME, rs.POSITION, rs.DATA_TYPE, rs.IN_OUT, rs.IS_REQUIRED, rs.DEFAULT_VALUE, rs.GROUP_ID, rs.QUERY_VALUE)"

                        sCommand.Parameters.Add("TEST_ID", OracleDbType.Int64).Value = sTEST_ID
                        sCommand.Parameters.Add("ARGUMENT_NAME", OracleDbType.Varchar2, 128).Value = row("ARGUMENT_NAME")
                        sCommand.Parameters.Add("DATA_TYPE", OracleDbType.Varchar2, 30).Value = row("DATA_TYPE")
                        sCommand.Parameters.Add("POSITION", OracleDbType.Int16).Value = row("POSITION")
                        sCommand.Parameters.Add("IN_OUT", OracleDbType.Varchar2, 9).Value = row("IN_OUT")
                        ' These four columns are stored as NULL for every argument of the new
                        ' test.
                        sCommand.Parameters.Add("IS_REQUIRED", OracleDbType.Int16).Value = DBNull.Value
                        sCommand.Parameters.Add("DEFAULT_VALUE", OracleDbType.Varchar2, 500).Value = DBNull.Value
                        sCommand.Parameters.Add("GROUP_ID", OracleDbType.Int16).Value = DBNull.Value
                        sCommand.Parameters.Add("QUERY_VALUE", OracleDbType.Varchar2, 500).Value = DBNull.Value

                        sCommand.ExecuteNonQuery()

                    Next

                    ' Reached only when the insert and every merge succeeded.
                    sTransaction.Commit()

                Catch ex As Exception

                    ' Undoes the configuration row and any arguments merged so far.
                    sTransaction.Rollback()
                    MsgBox("Inserting new test failed with error: " & ex.Message, MsgBoxStyle.Critical, Me.Text)

                End Try

            End Using

        End Using

        ' The form closes whether the test was saved or rolled back.
        Me.Close()


    End Sub
End Class
