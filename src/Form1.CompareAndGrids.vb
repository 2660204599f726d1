' Holds Form1 handlers for Oracle object recompilation, source comparison between two databases,
' test-configuration grid editing, tree and layout helpers, and handing source settings to other
' code. The compare handler walks the checked tree nodes, reads each object's source from the
' source and target connections, writes both to files, and starts the external compare tool on
' them. The fields _dataTable, _sourceScriptFile and _targetScriptFile are overwritten for each
' object in turn. The two test-configuration grids share a rule: GROUP_ID is filled when
' QUERY_VALUE gets a value and cleared when QUERY_VALUE is deleted.
Imports DeployManager.DeployManagerService
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Oracle.ManagedDataAccess.Client
Imports Oracle.ManagedDataAccess.Types
Imports System.Reflection
Imports System.Data.OleDb
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Data.Sql.SqlDataSourceEnumerator
Imports System.Net.Mail
Imports System.Net.Mime
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Definitions"


#End Region

#Region "Variables"

    'Form Module variables
#End Region

    ''' <summary>
    ''' Compiles the matching objects in one anonymous PL/SQL block, then queries whether any remain
    ''' invalid and shows a message with the first ORA- error found.
    ''' </summary>
    Private Sub RecompileInvalidObjects(conn As OracleConnection, owner As String, object_name As String)

        Using frmmsg As New MyMessageBox
            Using comm As New OracleCommand
                comm.Connection = conn
                ' Named binding is needed because :vowner occurs twice in each statement;
                ' positional binding would expect one parameter per occurrence.
                comm.BindByName = True

                comm.CommandType = Data.CommandType.Text

                ' When the bound owner is NULL, the "OR :vowner IS NULL" clause lets an object of
                ' any owner match.
                comm.Parameters.Add("vowner", OracleDbType.Varchar2, 100).Value = owner
                comm.Parameters.Add("vobject_name", OracleDbType.Varchar2, 100).Value = object_name

                ' ORDER BY 4 sorts on recompile_order, so a PACKAGE (1) compiles before its
                ' PACKAGE BODY and the other types (2). Doubled quotes become double-quoted
                ' identifiers, which keeps case. WHEN OTHERS THEN NULL lets the loop continue
                ' after a compile fails.
                comm.CommandText = "BEGIN
  FOR cur_rec IN 
(  
	  SELECT DISTINCT o.owner,
             o.object_name,
             o.object_type,
             DECODE(o.object_type, 'PACKAGE', 1,
                                 'PACKAGE BODY', 2, 2) AS recompile_order
      FROM   all_objects o
      WHERE  o.object_type IN ('PACKAGE', 'PACKAGE BODY', 'VIEW', 'PROCEDURE', 'FUNCTION','VIEW' )
      --AND    o.status != 'VALID'
      AND ( o.owner = :vowner OR :vowner IS NULL )
      AND o.object_name = :vobject_name
      ORDER BY 4
)
  LOOP
    BEGIN
      IF cur_rec.object_type IN ('PACKAGE BODY') THEN
        EXECUTE IMMEDIATE 'ALTER PACKAGE ""' || cur_rec.owner || '"".""' || cur_rec.object_name || '"" COMPILE BODY';
    Else
    EXECUTE IMMEDIATE 'ALTER ' || cur_rec.object_type || ' ""' || cur_rec.owner || '"".""' || cur_rec.object_name || '"" COMPILE';
      End If;
    Exception WHEN OTHERS THEN NULL;
    End;
  End Loop;
End;"

                comm.ExecuteNonQuery()


                ' Reuses the same command and its bound parameters. Grouping by name gives at most
                ' one row, and MAX picks a single error line containing ORA-.
                comm.CommandText = "Select  o.OBJECT_NAME, MAX(e.TEXT) AS ORA_ERROR FROM all_objects o left Join all_errors e ON e.OWNER = o.owner And e.NAME = o.object_name And e.TYPE = o.object_type And e.TEXT Like '%ORA-%' WHERE
                    o.object_type IN( 'PACKAGE', 'PACKAGE BODY', 'VIEW', 'PROCEDURE', 'FUNCTION','VIEW' ) And o.status != 'VALID' And( o.owner = :vowner Or :vowner Is NULL )	And o.object_name = :vobject_name Group BY o.OBJECT_NAME"

                Using adapter As New OracleDataAdapter(comm)

                    Using dataset As New DataSet
                        adapter.Fill(dataset)
                        ' No row means nothing matching is still invalid, so no message is shown.
                        If dataset.Tables(0).Rows.Count > 0 Then
                            ' A NULL from the left join turns into an empty string, so only real
                            ' error text over 5 characters is shown.
                            If Len(dataset.Tables(0).Rows(0).Item("ORA_ERROR").ToString) > 5 Then
                                MsgBox("Object " & owner & "." & object_name & " remained invalid and should be recompiled manually because of ORA error: " & vbCrLf & dataset.Tables(0).Rows(0).Item("ORA_ERROR").ToString)
                            Else
                                MsgBox("Object " & owner & "." & object_name & " remained invalid and should be recompiled manually.")
                            End If
                        End If
                    End Using
                End Using
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Only users with the reader or admin flag set to 1 may compare. The form is disabled while
    ''' files are written and tools are started.
    ''' </summary>
    Private Sub CompareSelectedObjects(sender As Object, e As EventArgs) Handles btDeployManagerScriptCompare.Click

        If _isReader = 1 Or _isAdmin = 1 Then

            Me.Enabled = False

            'Single Object Script Text Comparison
            Dim checkedNodes As List(Of TreeNode) = Me.GetCheckedNodes(TreeViewDatabase)

            ' The Try wraps the whole loop, so one failing object skips all objects after it. The
            ' form is then re-enabled below.
            Try
            For Each checkedNode In checkedNodes
                ' FullPath joins levels with the tree's separator. Type nodes (one level) are
                ' skipped; their checked objects come as their own nodes.
                If IsNothing(checkedNode.Parent) Then Continue For
                ' The first path segment is the parent node's text and the second is the object's
                ' name; both are passed to the source lookup.
                Dim pathParts() = checkedNode.FullPath.Split("\")


                ' The source side is read first. The target is read only when the source returns
                ' rows, so an object missing at the source gets no compare.
                _dataTable = fnGetObjectSourceTextFromDB(conSourceConnectionString, pathParts(0), pathParts(1), _sourceSchemaName)
                If _dataTable.Rows.Count > 0 Then


                    ' Each checked object gets its own two files, so the compare tool started for
                    ' one object is not shown the next one's text.
                    _sourceScriptFile = sDataProjectContributorFileRepo & "\" & pathParts(1) & "_COMPARE_CODE_SOURCE.sql"
                    fnFormatSQLOrWriteToFile(_dataTable, _sourceScriptFile)


                    _dataTable = fnGetObjectSourceTextFromDB(conTargetConnectionString, pathParts(0), pathParts(1), _targetSchemaName)

                    _targetScriptFile = sDataProjectContributorFileRepo & "\" & pathParts(1) & "_COMPARE_CODE_TARGET.sql"
                    fnFormatSQLOrWriteToFile(_dataTable, _targetScriptFile)

                ' Each object starts its own tool process without waiting. The /dl and /dr labels
                ' show schema.object and the environment chosen for each side.
                Process.Start(_compareToolPath, """" & _sourceScriptFile & """ """ & _targetScriptFile & """ /s /e /x /wl /maximize /dl """ & _sourceSchemaName & "." & pathParts(1) & " on " & cbDeployManagerSourceDatabaseEnvironment.Text & """ /dr """ & _targetSchemaName & "." & pathParts(1) & " on " & cbDeployManagerTargetDatabaseEnvironment.Text & """")
                End If

            Next
            Catch ex As Exception
                MsgBox("Error while comparing: " & ex.Message, MsgBoxStyle.Critical)
            End Try


            Me.Enabled = True
        Else
            MsgBox("You are Not authorized To perform data compare actions. Please contact your repository administrator.", MsgBoxStyle.Information)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Delegates to the worklist refresh routine.
    ''' </summary>
    Private Sub RefreshWorklist(sender As Object, e As EventArgs) Handles btnRefreshScriptWorkGrid.Click
        fnDataGridWorklist_Refresh()
    End Sub

#Region "Template Testing"

    ''' <summary>
    ''' Delete empties the selected cells to DBNull instead of removing rows.
    ''' </summary>
    Private Sub OnTestConfigGridKeyDown(sender As Object, e As KeyEventArgs) Handles sDataGridTestConfig.KeyDown
        If e.KeyData <> Keys.Delete Then Exit Sub
        For Each cell In sDataGridTestConfig.SelectedCells
            cell.Value = System.DBNull.Value

        Next
    End Sub

    Private Sub OnTestConfigChildCellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles sDataGridTestConfigChild.CellValueChanged

        'automat. logic: when user enters a condition then automatically assign new group condition number:
        If e.RowIndex < 0 Then Exit Sub
        ' Entering a QUERY_VALUE defaults an empty GROUP_ID to 1 and keeps any existing group.
        ' Setting GROUP_ID raises this event again, but that column name does not match, so it
        ' does not recurse.
        If sDataGridTestConfigChild.Rows(e.RowIndex).Cells(e.ColumnIndex).OwningColumn.Name = "QUERY_VALUE" Then
            sDataGridTestConfigChild.Rows(e.RowIndex).Cells("GROUP_ID").Value = IIf(IsDBNull(sDataGridTestConfigChild.Rows(e.RowIndex).Cells("GROUP_ID").Value), 1, sDataGridTestConfigChild.Rows(e.RowIndex).Cells("GROUP_ID").Value)
        End If

    End Sub

    Private Sub OnChildGridKeyDown(sender As Object, e As KeyEventArgs) Handles sDataGridTestConfigChild.KeyDown
        If e.KeyData <> Keys.Delete Then Exit Sub
        For Each cell In sDataGridTestConfigChild.SelectedCells
            cell.Value = System.DBNull.Value
            ' Clearing QUERY_VALUE above can raise the cell-changed handler, which sets GROUP_ID
            ' to 1. Clearing GROUP_ID afterwards leaves it empty.
            If cell.OwningColumn.Name = "QUERY_VALUE" Then sDataGridTestConfigChild.Rows(cell.RowIndex).Cells("GROUP_ID").Value = System.DBNull.Value
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Collects checked nodes depth first, so a parent comes before its children at every level.
    ''' </summary>
    Private Function GetCheckedNodes(ByVal treeView As TreeView) As List(Of TreeNode)
        Dim checkedNodes As New List(Of TreeNode)
        For Each node As TreeNode In treeView.Nodes
            AddCheckedNodes(node, checkedNodes)
        Next
        Return checkedNodes
    End Function
    Private Sub AddCheckedNodes(ByVal node As TreeNode, ByVal checkedNodes As List(Of TreeNode))
        If node.Checked Then
            checkedNodes.Add(node)
        End If
        For Each child As TreeNode In node.Nodes
            AddCheckedNodes(child, checkedNodes)

        Next
    End Sub


    ''' <summary>
    ''' Centers on the owner's client area in screen coordinates, or else on the working area of the
    ''' screen holding the form. For example, area (0,0,1920x1040) and form 800x600 give (560,220).
    ''' </summary>
    Private Sub CenterForm(ByVal form As System.Windows.Forms.Form, Optional ByVal owner As System.Windows.Forms.Form = Nothing)

        ' Manual start position is needed, or the Location set below is ignored when the form is
        ' shown.
        form.StartPosition = FormStartPosition.Manual

        Dim area As Rectangle
        If owner IsNot Nothing Then
            area = owner.RectangleToScreen(owner.ClientRectangle)

        Else
            area = Screen.FromPoint(form.Location).WorkingArea
        End If

        ' Integer division keeps pixel positions whole; a form larger than the area gets a
        ' position left of or above the area.
        Dim posX As Integer = (area.Left + ((area.Width - form.Width) \ 2))
        Dim posY As Integer = (area.Top + ((area.Height - form.Height) \ 2))

        form.Location = New Point(posX, posY)

    End Sub

    ''' <summary>
    ''' Reads the four values at call time, so callers get the current selection and schema, not
    ''' values stored earlier.
    ''' </summary>
    Function fnScriptWorkDBObject2Script() As Tuple(Of String, String, String, String)

        ' Tuple order: source environment, file repository, source connection string, source schema name.
        Return (New Tuple(Of String, String, String, String)(cbDeployManagerSourceDatabaseEnvironment.Text, sDataProjectContributorFileRepo, conSourceConnectionString, _sourceSchemaName))

    End Function

End Class
