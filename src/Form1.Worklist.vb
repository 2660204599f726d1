' Loads a filtered worklist from an Oracle stored procedure into the scripts grid, colours each
' row's priority cell as it paints, and switches the form between its database and scripts panels.
' The refresh reads the current filter controls and passes them as stored-procedure parameters. It
' then copies the returned cursor into an in-memory DataTable, with an icon chosen per work type,
' and binds a sorted DataView of that table to the grid. The priority colouring runs on every row
' paint of that grid and finds its cell by the PRIORITY column name, so it depends on the bound
' table keeping that column. The refresh opens and disposes its own connection on each call, while
' the form-wide connection field is closed only when the form closes.
Imports Oracle.ManagedDataAccess.Client

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Global variables used in this class"

#End Region

#Region "Form controls events handlers"

    ''' <summary>
    ''' Rebuilds the grid from scratch on each call. Errors from opening the connection, parsing
    ''' filter values or binding are caught by the outer handler and shown in a message box, so
    ''' nothing propagates to the caller.
    ''' </summary>
    Public Sub fnDataGridWorklist_Refresh()
        Dim moduleFilterText As String = filterModule.Text.ToString()

        Try
            ' Once the grid is bound to a data source, Rows.Clear throws, which is why the error
            ' is swallowed. In that case the DataSource assignment further down replaces the rows
            ' anyway.
            DataGridViewScripts.Rows.Clear()
        Catch
            'DO Nothing
        End Try

        Try
            Using conn As New OracleConnection
                conn.ConnectionString = conConnectionString
                conn.Open()
                Using cmd As OracleCommand = conn.CreateCommand()

                    'First Splitting the string on - and taking the first part, since we separate module from ID
                    If filterModuleWithAll.Checked = False Then
                        ' For example, "SALES - 12" splits on " -" into "SALES" and " 12", leaving
                        ' "SALES", which is sent below as "SALES%". Empty text yields no parts and
                        ' falls back to "", which is sent as "%".
                        moduleFilterText = If(moduleFilterText.Split(New String() {" -"}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault(), "")
                    End If

                    cmd.Connection = conn
                    cmd.Parameters.Add(New OracleParameter("P_PROJECT_ID", OracleDbType.Int64)).Direction = ParameterDirection.Input
                    ' The selected project value is converted through its string form. With no
                    ' selection, Parse throws and the outer Catch reports it, so the procedure is
                    ' not called.
                    cmd.Parameters("P_PROJECT_ID").Value = Int32.Parse(cbDeployManagerProject.SelectedValue)
                    cmd.Parameters.Add(New OracleParameter("P_FILTERSTATUS", OracleDbType.Int64)).Direction = ParameterDirection.Input
                    ' The status is parsed only when all statuses is unchecked.
                    cmd.Parameters("P_FILTERSTATUS").Value = If(filterStatusesAllchk.Checked, Nothing, CObj(Int32.Parse(filterStatus.SelectedValue)))
                    cmd.Parameters.Add(New OracleParameter("P_CONTRIBUTOR_ID", OracleDbType.Int64)).Direction = ParameterDirection.Input
                    ' IIf evaluates both branches, so SelectedValue is read even when the list is
                    ' empty. With no items, -999999 is sent as the contributor id.
                    cmd.Parameters("P_CONTRIBUTOR_ID").Value = Int32.Parse(IIf(filterContributor.Items.Count = 0, -999999, filterContributor.SelectedValue))
                    cmd.Parameters.Add(New OracleParameter("P_FILTERMODULE", OracleDbType.Varchar2, 500)).Direction = ParameterDirection.Input
                    ' With all modules checked the parameter is left Nothing; otherwise the module
                    ' prefix gets a trailing % appended.
                    cmd.Parameters("P_FILTERMODULE").Value = IIf(filterModuleWithAll.Checked, Nothing, moduleFilterText & "%")
                    cmd.Parameters.Add(New OracleParameter("P_FILTERLASTUPDDATEFROM", OracleDbType.Date)).Direction = ParameterDirection.Input
                    ' An unchecked date picker sends DBNull, so each end of the two date ranges
                    ' can be left open independently of the other.
                    cmd.Parameters("P_FILTERLASTUPDDATEFROM").Value = IIf(filterLastUpdDateFrom.Checked, filterLastUpdDateFrom.Value, DBNull.Value)
                    cmd.Parameters.Add(New OracleParameter("P_FILTERLASTUPDDATETO", OracleDbType.Date)).Direction = ParameterDirection.Input
                    cmd.Parameters("P_FILTERLASTUPDDATETO").Value = IIf(filterLastUpdDateTo.Checked, filterLastUpdDateTo.Value, DBNull.Value)
                    cmd.Parameters.Add(New OracleParameter("P_FILTERDEVDEPLOYDATEFROM", OracleDbType.Date)).Direction = ParameterDirection.Input
                    cmd.Parameters("P_FILTERDEVDEPLOYDATEFROM").Value = IIf(filterDEVDeployDateFrom.Checked, filterDEVDeployDateFrom.Value, DBNull.Value)
                    cmd.Parameters.Add(New OracleParameter("P_FILTERDEVDEPLOYDATETO", OracleDbType.Date)).Direction = ParameterDirection.Input
                    cmd.Parameters("P_FILTERDEVDEPLOYDATETO").Value = IIf(filterDEVDeployDateTo.Checked, filterDEVDeployDateTo.Value, DBNull.Value)

                    ' The procedure returns its rows through this ref cursor output parameter,
                    ' which ExecuteReader reads below.
                    cmd.Parameters.Add(New OracleParameter("P_REZULTAT", OracleDbType.RefCursor)).Direction = ParameterDirection.Output

                    cmd.CommandText = "DBMAN_WORKLIST_GRID_REFRESH"
                    cmd.CommandType = CommandType.StoredProcedure
                    ' Rows.Add below fills values by position, so this column order must match the
                    ' argument order of that call exactly.
                    Dim GridViewDataTable As New DataTable()
                    With GridViewDataTable
                        .Columns.Add("WORK_ID", GetType(System.Int64))
                        .Columns.Add("CONTRIBUTOR_INITIALS", GetType(System.String))
                        .Columns.Add("CONTRIBUTOR_ID", GetType(System.String))
                        .Columns.Add("IS_ACTIVE", GetType(System.Int16))
                        .Columns.Add("WORK_TYPE_ID", GetType(System.Int16))
                        .Columns.Add("WORK_TYPE_IMAGE_DATA", GetType(System.Drawing.Bitmap))
                        .Columns.Add("PROJECT_MODULE_ID", GetType(System.Int64))
                        .Columns.Add("MODULE", GetType(System.String))
                        .Columns.Add("DESCRIPTION", GetType(System.String))
                        .Columns.Add("PRIORITY", GetType(System.Int16))
                        .Columns.Add("PERCENT_COMPLETE", GetType(System.Double))
                        .Columns.Add("UPDATED_DATE", GetType(System.DateTime))
                        .Columns.Add("RELATED_DB_OBJECT", GetType(System.String))
                        .Columns.Add("DEPLOY_VERSION_NUMBER", GetType(System.String))
                        .Columns.Add("DATE_DEPLOY_DEV", GetType(System.DateTime))
                        .Columns.Add("DATE_DEPLOY_TEST", GetType(System.DateTime))
                        .Columns.Add("DATE_DEPLOY_PROD", GetType(System.DateTime))
                        .Columns.Add("LINK", GetType(System.String))
                        .Columns.Add("ASSOCIATED_SCRIPTS", GetType(System.String))
                        .Columns.Add("PROJECT_ID", GetType(System.Int64))
                    End With
                    ' A failure while reading is reported. The grid is still bound, showing the
                    ' rows read before the error.
                    Try
                        Dim dr As OracleDataReader = cmd.ExecuteReader()

                        Dim GridImage As Bitmap = New Bitmap(Global.Deployment.LocalizedResources.grid_icon_other_new)
                        If dr.HasRows Then
                            While dr.Read
                                ' Work type 1 maps to the bug icon, 2 to new feature, 3 to
                                ' optimization, and any other value to the generic icon. The
                                ' chosen bitmap is stored in the WORK_TYPE_IMAGE_DATA column of
                                ' that row.
                                Select Case dr("WORK_TYPE_ID")
                                    Case 1
                                        GridImage = Global.Deployment.LocalizedResources.grid_icon_bug_new2
                                    Case 2
                                        GridImage = Global.Deployment.LocalizedResources.grid_icon_new_feature
                                    Case 3
                                        GridImage = Global.Deployment.LocalizedResources.grid_icon_optimization_new
                                    Case Else
                                        GridImage = Global.Deployment.LocalizedResources.grid_icon_other_new
                                End Select
                                GridViewDataTable.Rows.Add(dr("WORK_ID"), dr("CONTRIBUTOR_INITIALS"), dr("CONTRIBUTOR_ID"), dr("IS_ACTIVE"), dr("WORK_TYPE_ID"), GridImage, dr("PROJECT_MODULE_ID"), dr("MODULE"), dr("DESCRIPTION"), dr("PRIORITY"), dr("PERCENT_COMPLETE"), dr("UPDATED_DATE"), dr("RELATED_DB_OBJECT"), dr("DEPLOY_VERSION_NUMBER"), dr("DATE_DEPLOY_DEV"), dr("DATE_DEPLOY_TEST"), dr("DATE_DEPLOY_PROD"), dr("LINK"), dr("ASSOCIATED_SCRIPTS"), dr("PROJECT_ID"))
                            End While
                            ' The reader is closed here only on the path where rows were returned.
                            dr.Close()
                        End If
                    Catch ex As Exception
                        MsgBox("Error while refreshing grid." & ex.Message, MsgBoxStyle.Critical, Me.Text)
                    End Try

                    Dim GridViewDataSource As DataView
                    ' Status value 1 sorts by priority ascending, then most recently updated
                    ' first. Any other value, including no selection, sorts by update date alone.
                    ' The status combo decides the sort even when all statuses is checked, and the
                    ' "1 = 1" filter keeps every row.
                    If filterStatus.SelectedValue = 1 Then
                        GridViewDataSource = New DataView(GridViewDataTable, "1 = 1 ", "PRIORITY Asc, UPDATED_DATE Desc", DataViewRowState.CurrentRows)
                    Else
                        GridViewDataSource = New DataView(GridViewDataTable, "1 = 1 ", "UPDATED_DATE Desc", DataViewRowState.CurrentRows)
                    End If

                    DataGridViewScripts.DataSource = GridViewDataSource
                    conn.Close()
                End Using
            End Using
        Catch ex As Exception
            MsgBox("Error while refreshing grid." & ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try

    End Sub

    ''' <summary>
    ''' Runs before each row paints, so the colour always follows the cell's current value. For
    ''' example, priority 2 paints LemonChiffon, while 0 or 5 fall through to MediumSeaGreen, the
    ''' same colour an empty priority gets. The Cells lookup by the name PRIORITY needs a grid
    ''' column with that name.
    ''' </summary>
    Private Sub ColorPriorityCell(ByVal sender As Object, ByVal e As DataGridViewRowPrePaintEventArgs) Handles DataGridViewScripts.RowPrePaint

        Dim row As DataGridViewRow = DataGridViewScripts.Rows(e.RowIndex)

        ' A cell holding Nothing compares as 0, so it takes the Else colour. DBNull, which cannot be
        ' compared, gets that colour first.
        If IsDBNull(row.Cells("PRIORITY").Value) Then
            row.Cells("PRIORITY").Style.BackColor = Color.MediumSeaGreen
        ElseIf row.Cells("PRIORITY").Value = 1 Then
            row.Cells("PRIORITY").Style.BackColor = Color.MistyRose
        ElseIf row.Cells("PRIORITY").Value = 2 Then
            row.Cells("PRIORITY").Style.BackColor = Color.LemonChiffon
        ElseIf row.Cells("PRIORITY").Value = 3 Then
            row.Cells("PRIORITY").Style.BackColor = Color.GreenYellow
        ElseIf row.Cells("PRIORITY").Value = 4 Then
            row.Cells("PRIORITY").Style.BackColor = Color.LightGreen
        Else
            row.Cells("PRIORITY").Style.BackColor = Color.MediumSeaGreen
        End If
        ' This only clears the local reference; the style set above stays on the cell.
        row = Nothing
    End Sub

    ''' <summary>
    ''' Closes and disposes the form-wide connection as the form is closing. The grid refresh never
    ''' touches this field.
    ''' </summary>
    Private Sub CloseDatabaseConnection(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        _databaseConnection.Close()
        _databaseConnection.Dispose()
    End Sub

    ''' <summary>
    ''' CheckedChanged fires both for the radio button being checked and for the one being
    ''' unchecked. The Checked test limits the work to the newly chosen button. The database view
    ''' shows the target panel and the tree view.
    ''' </summary>
    Private Sub ShowDatabasePanel(sender As System.Object, e As System.EventArgs) Handles rbDatabase.CheckedChanged
        If rbDatabase.Checked Then
            GroupBoxDatabase.Visible = True
            GroupBoxDeployScripts.Visible = False
            targetPanel.Visible = True
            testPanel.Visible = False
            TreeViewDatabase.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the database handler: the scripts group is shown and the target panel and tree view
    ''' are hidden. testPanel stays hidden in both views. CheckLicense runs each time the scripts
    ''' view is selected, after the panels have been switched.
    ''' </summary>
    Private Sub ShowScriptsPanel(sender As System.Object, e As System.EventArgs) Handles rbScripts.CheckedChanged
        If rbScripts.Checked Then
            GroupBoxDeployScripts.Visible = True
            GroupBoxDatabase.Visible = False
            targetPanel.Visible = False
            testPanel.Visible = False
            TreeViewDatabase.Visible = False
            CheckLicense()
        End If
    End Sub

#End Region


End Class
