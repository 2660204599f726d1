' Compares database objects across environments. A background worker queries each configured
' Oracle environment's catalog for the selected object types and merges the rows into one table.
' The completion handler then passes that table to LoadEnvironmentComparison, colors the database
' tree and re-enables the controls the worker disabled. The row pre-paint handler marks invalid
' cells per environment, while ColorComparisonRows marks tree nodes from the loaded grid, so it
' must run after the grid is filled.
Imports Oracle.ManagedDataAccess.Client

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on the UI thread after the worker ends; e.Result is Nothing when the worker skipped
    ''' loading or stopped on a query error.
    ''' </summary>
    Private Sub OnObjectsLoadCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles loadRunWorkerObjectsComparison.RunWorkerCompleted
        Visible = True

        LoadEnvironmentComparison(e.Result)
        ' Coloring reads the grid, so it must follow the load.
        ColorComparisonRows()
        ' Mono sizes the AllCells columns at binding from the headers alone.
        sDataGridEnvironmentsComparison.AutoResizeColumns()

        ' Forces the bar to 100, since the worker only reports steps of 30 per environment.
        ProgressBarObjectComp.Value = 100
        txProgressBarObjectCompLabel.Text = "100%"
        txProgressBarObjectCompLabel.Visible = True
        ProgressBarObjectComp.Refresh()

        ' Re-enables the controls disabled at the start of LoadObjectsInBackground.
        cbDeployManagerProject.Enabled = True
        imDDLObjectRefresh.Enabled = True
        lvList.Enabled = True
        dtDDLDevChgDate.Enabled = True
    End Sub


    ''' <summary>
    ''' Before each row paints, tints the DEV, TEST and PROD cells whose matching _INVALID column
    ''' holds a value; a DBNull gives an empty color, which clears an earlier tint on that cell.
    ''' </summary>
    Private Sub HighlightInvalidCells(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPrePaintEventArgs) Handles sDataGridEnvironmentsComparison.RowPrePaint


        Dim row As System.Windows.Forms.DataGridViewRow = Me.sDataGridEnvironmentsComparison.Rows(e.RowIndex)
        Dim DEVStyle As System.Windows.Forms.DataGridViewCellStyle = row.Cells("DEV").Style
        DEVStyle.BackColor = IIf(IsDBNull(Me.sDataGridEnvironmentsComparison.Rows(e.RowIndex).Cells("DEV_INVALID").Value), Nothing, Color.MistyRose)

        Dim TESTStyle As System.Windows.Forms.DataGridViewCellStyle = row.Cells("TEST").Style
        TESTStyle.BackColor = IIf(IsDBNull(Me.sDataGridEnvironmentsComparison.Rows(e.RowIndex).Cells("TEST_INVALID").Value), Nothing, Color.MistyRose)

        Dim PRODStyle As System.Windows.Forms.DataGridViewCellStyle = row.Cells("PROD").Style
        PRODStyle.BackColor = IIf(IsDBNull(Me.sDataGridEnvironmentsComparison.Rows(e.RowIndex).Cells("PROD_INVALID").Value), Nothing, Color.MistyRose)

        row = Nothing
    End Sub

    Private Sub ColorComparisonRows()

        ' Both stay 0 when no environment row matches the selection.
        Dim src_type As Short = 0
        Dim dst_type As Short = 0

        For Each row As Object In Me._environmentTable.Rows

            ' Resolves the selected source and target environments to their ENVIRONMENT_TYPE, used
            ' below as a column offset into the grid.
            If Me.cbDeployManagerSourceDatabaseEnvironment.SelectedValue = row.Item("ENVIRONMENT_ID") Then
                src_type = row.Item("ENVIRONMENT_TYPE")
            End If

            If Me.cbDeployManagerTargetDatabaseEnvironment.SelectedValue = row.Item("ENVIRONMENT_ID") Then
                dst_type = row.Item("ENVIRONMENT_TYPE")
            End If

        Next

        For Each typeNode As TreeNode In Me.TreeViewDatabase.Nodes
            For Each objectNode As Object In typeNode.Nodes

                Dim lastDdlTime As Object

                Dim lastDeployTime


                ' Prefixing with an empty string turns DBNull cells into text, so they compare
                ' against the node's Tag NAME and TYPE; only the first match is used.
                Dim matchingRows = (
                    From row As DataGridViewRow In Me.sDataGridEnvironmentsComparison.Rows.Cast(Of Object)()
                    Where ("" & row.Cells("ObjectName").Value = objectNode.Tag("NAME")) And ("" & row.Cells("ObjectType").Value = objectNode.Tag("TYPE"))).ToList()

                If matchingRows.Count > 0 Then

                    ' Timestamp columns start at index 1 and status columns at index 4, one per
                    ' environment type, e.g. source type 0 and target type 2 compare Cells(1) with
                    ' Cells(3) and read the status from Cells(4).
                    lastDdlTime = matchingRows(0).Cells(1 + src_type).Value
                    lastDeployTime = matchingRows(0).Cells(1 + dst_type).Value

                    If Not IsDBNull(matchingRows(0).Cells(4 + src_type).Value) Then

                        'here is the catch: th object status value must first be checked to "show" the issue.
                        objectNode.BackColor = Color.MistyRose
                    Else

                        ' A negative difference means the target was deployed before the source's
                        ' last DDL change, e.g. DDL at 10:05 and deploy at 10:00 gives -300
                        ' seconds, so the node turns yellow; a missing time leaves it unchanged.
                        If Not IsDBNull(lastDeployTime) AndAlso Not IsDBNull(lastDdlTime) AndAlso DateDiff(DateInterval.Second, lastDdlTime, lastDeployTime) < 0 Then
                            objectNode.BackColor = Color.Yellow
                        End If
                    End If

                End If

            Next
        Next

    End Sub

    ''' <summary>
    ''' Runs on the worker thread, so control changes go through Invoke; with an empty type list
    ''' nothing is loaded and no result is set.
    ''' </summary>
    Private Sub LoadObjectsInBackground(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles loadRunWorkerObjectsComparison.DoWork

        If lvList.Items.Count > 0 Then
            Invoke(New MethodInvoker(Sub()
            ' Restores the five type checkboxes from _objectTypesIncluded in the order package,
            ' procedure, view, function, table, which the query parameters below rely on.
            lvList.Items.Item(0).Checked = IIf(_objectTypesIncluded(0) = "True", True, False)
            lvList.Items.Item(1).Checked = IIf(_objectTypesIncluded(1) = "True", True, False)
            lvList.Items.Item(2).Checked = IIf(_objectTypesIncluded(2) = "True", True, False)
            lvList.Items.Item(3).Checked = IIf(_objectTypesIncluded(3) = "True", True, False)
            lvList.Items.Item(4).Checked = IIf(_objectTypesIncluded(4) = "True", True, False)

            cbDeployManagerProject.Enabled = False
            imDDLObjectRefresh.Enabled = False
            lvList.Enabled = False
            dtDDLDevChgDate.Enabled = False
            End Sub))


            Dim i As Int16 = 0


            ' Every environment is filled into the same DataSet; without a table name the adapter
            ' reuses its default table, so rows accumulate in Tables(0).
            Using ds As New DataSet

                For Each row As Object In Me._environmentTable.Rows

                    i = i + 1

                    Using oConn As New OracleConnection
                        ' Credentials are appended to the stored connection string, with the
                        ' password decrypted per environment.
                        oConn.ConnectionString = row.Item("ENVIRONMENT_CONNECTION_STRING") + ";User ID=" + row.Item("ENVIRONMENT_USER") + ";Password=" + _encryptor.decrypt(row.Item("ENVIRONMENT_PASSWORD")) + ";"

                        Using oCmd As New OracleCommand
                            oCmd.Connection = oConn
                            ' Parameters are matched to their :names in the SQL rather than by
                            ' position.
                            oCmd.BindByName = True
                            oCmd.CommandType = Data.CommandType.Text

                            ' Rows are tagged with the environment's type so merged rows stay
                            ' distinguishable; a status text longer than three characters limits
                            ' results to fewer than 30 rows, and each OR branch matches only when
                            ' its flag equals 'True'.
                            oCmd.CommandText = "select :ENVIRONMENT_TYPE as ENVIRONMENT_TYPE, OBJECT_TYPE, OBJECT_NAME, LAST_DDL_TIME, STATUS from all_objects o " & vbCrLf _
                                                & "WHERE o.OWNER = :POWNER" & IIf(Len(Me.TextBlockStatus.Text) > 3, " AND ROWNUM < 30 ", "") _
                                                & " And (" & vbCrLf _
                                                & "OBJECT_TYPE IN ( 'PACKAGE', 'PACKAGE BODY') and :PPACKAGE = 'True' OR" & vbCrLf _
                                                & "OBJECT_TYPE = 'PROCEDURE' and :PPROCEDURE = 'True' OR" & vbCrLf _
                                                & "OBJECT_TYPE = 'VIEW' and :PVIEW = 'True' OR" & vbCrLf _
                                                & "OBJECT_TYPE = 'FUNCTION' and :PFUNCTION = 'True' OR" & vbCrLf _
                                                & "OBJECT_TYPE = 'TABLE' and :PTABLE = 'True'" & vbCrLf _
                                                & ")"

                            oCmd.Parameters.Add("ENVIRONMENT_TYPE", OracleDbType.Char).Value = row.Item("ENVIRONMENT_TYPE")

                            oCmd.Parameters.Add("POWNER", OracleDbType.Varchar2, 30).Value = row.Item("SCHEMA_NAME")
                            ' Boolean.ToString gives 'True' or 'False', matching the literal
                            ' compared in the SQL.
                            oCmd.Parameters.Add("PPACKAGE", OracleDbType.Varchar2, 5).Value = lvList.Items.Item(0).Checked.ToString
                            oCmd.Parameters.Add("PPROCEDURE", OracleDbType.Varchar2, 5).Value = lvList.Items.Item(1).Checked.ToString
                            oCmd.Parameters.Add("PVIEW", OracleDbType.Varchar2, 5).Value = lvList.Items.Item(2).Checked.ToString
                            oCmd.Parameters.Add("PFUNCTION", OracleDbType.Varchar2, 5).Value = lvList.Items.Item(3).Checked.ToString
                            oCmd.Parameters.Add("PTABLE", OracleDbType.Varchar2, 5).Value = lvList.Items.Item(4).Checked.ToString

                            Using oAdp As New OracleDataAdapter(oCmd)
                                Try
                                    oAdp.Fill(ds)
                                Catch ex As Exception
                                    ' The shown string is cut before ';Password', or at the first
                                    ' semicolon if absent, e.g. 'Data Source=X;User
                                    ' ID=u;Password=p;' shows 'Data Source=X;User ID=u'. Exiting
                                    ' skips the remaining environments and leaves e.Result unset.
                                    MsgBox("Error executing query on: " & oConn.ConnectionString.Substring(0, IIf(oConn.ConnectionString.IndexOf("Password") = -1, oConn.ConnectionString.IndexOf(";") + 1, oConn.ConnectionString.IndexOf("Password")) - 1) & "..." & vbCrLf & ex.Message, MsgBoxStyle.Critical)
                                    Exit Sub
                                End Try
                            End Using
                        End Using

                        ' Progress grows by 30 per environment, e.g. 30, 60, 90 for three.
                        loadRunWorkerObjectsComparison.ReportProgress((i * 30), ds.Tables(0))

                        Invoke(New MethodInvoker(Sub()
                        txProgressBarObjectCompLabel.Text = (i * 30).ToString & "%"
                        End Sub))

                        oConn.Close()

                    End Using

                Next

                ' No table exists only when no environment row was processed.
                If ds.Tables.Count > 0 Then
                    e.Result = ds.Tables(0)
                End If

            End Using

        End If

    End Sub


End Class
