Imports System.Management
Imports Oracle.ManagedDataAccess.Client
Imports Oracle.ManagedDataAccess.Types
Imports System.IO

Public Class DeployManagerScriptWorkNew
    Dim DBCmdWorklist As OracleCommand ' Set command object for Oracle database
    Dim DBConnRepository As OracleConnection = New OracleConnection()
    Public conConnectionString As String

    ''' <summary>
    ''' One edit-link dialog is created per instance of this form and reused on every edit.
    ''' </summary>
    Dim FrmDeployScriptEditLink As DeployManagerScriptEditLink = New DeployManagerScriptEditLink

    Private Sub btnDeployScriptClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeployScriptClose.Click
        ' Hiding keeps the instance and the entered values. Nothing is written to the database.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub BrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        OpenFileDialog1.ShowDialog()
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        ' The chosen path is added unchecked. The same file can be added more than once.
        DeployScriptAssociatedCheckedList.Items.Add(OpenFileDialog1.FileName, False)
        DeployScriptAssociatedCheckedList.Refresh()
    End Sub

    Private Sub btScriptWorkClearAll_Click(sender As Object, e As EventArgs) Handles btScriptWorkClearAll.Click
        DeployScriptAssociatedCheckedList.Items.Clear()
    End Sub

    Private Sub DeployScriptAssociatedCheckedList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DeployScriptAssociatedCheckedList.SelectedIndexChanged
        Dim iIndex As Integer
        iIndex = DeployScriptAssociatedCheckedList.SelectedIndex
        If iIndex <> -1 Then
            Dim myState As CheckState
            myState = DeployScriptAssociatedCheckedList.GetItemCheckState(iIndex)
            If myState = CheckState.Checked Then
                myState = CheckState.Unchecked
            Else
                myState = CheckState.Checked
                btScriptWorkRemoveSelected.Visible = True
            End If
            DeployScriptAssociatedCheckedList.SetItemCheckState(iIndex, myState)
        End If
    End Sub

    Private Sub btnDeployScriptSave_Click(sender As Object, e As EventArgs) Handles btnDeployScriptSave.Click
        Dim StrNewScriptAssociatedList As String = Nothing
        ' Only an exactly empty description is refused. Whitespace-only text passes.
        If tbScriptWorkDescription.Text = String.Empty Then
            MsgBox("Description must not be empty!")
            Exit Sub
        End If
        Try
            ' Entries are joined one per line into a single value. An empty list leaves the value
            ' Nothing. The list has Sorted set, so the stored order is alphabetical, not the order
            ' of adding.
            For i As Integer = 0 To (DeployScriptAssociatedCheckedList.Items.Count - 1)
                If (i = 0) Then
                    StrNewScriptAssociatedList = DeployScriptAssociatedCheckedList.Items(i)
                Else
                    StrNewScriptAssociatedList = StrNewScriptAssociatedList + Environment.NewLine + DeployScriptAssociatedCheckedList.Items(i)
                End If
            Next i
            ' If WORK_ID = 0, this is a new task . The program adds a new line in table DBMAN_WORKLIST,
            ' If WORK_ID > 0, this is a task update.
            If (Integer.Parse(txtDeployScriptWorkID.Text) > 0) Then
                '--- If the work_id is > 0, we update the given worklist entry in table DBMAN_WORKLIST
                ' The table DBMAN_WORKLIST does not change the PROJECT_ID. The work is associated only to one project !
                DBCmdWorklist = New OracleCommand("UPDATE DBMAN_WORKLIST SET CONTRIBUTOR_ID = :CONTRIBUTOR_ID, WORK_TYPE_ID = :WORK_TYPE_ID, PROJECT_MODULE_ID = :PROJECT_MODULE_ID, PRIORITY = :PRIORITY, PERCENT_COMPLETE = :PERCENT_COMPLETE, DESCRIPTION = :DESCRIPTION, UPDATED_DATE = SYSDATE, ASSOCIATED_SCRIPTS = :ASSOCIATED_SCRIPTS, LINK = :LINK, RELATED_DB_OBJECT = :RELATED_DB_OBJECT WHERE WORK_ID = :WORK_ID", DBConnRepository)
                ' OracleCommand binds by position unless BindByName is set, so these
                ' Parameters.Add calls must follow the order of the placeholders in the SQL text.
                ' UPDATED_DATE uses SYSDATE and takes no bind.
                DBCmdWorklist.Parameters.Add("CONTRIBUTOR_ID", OracleDbType.Int64)
                DBCmdWorklist.Parameters("CONTRIBUTOR_ID").Value = cbScriptWorkContributor.SelectedValue
                DBCmdWorklist.Parameters.Add("WORK_TYPE_ID", OracleDbType.Int64)
                DBCmdWorklist.Parameters("WORK_TYPE_ID").Value = cbScriptWorkWorkType.SelectedValue
                DBCmdWorklist.Parameters.Add("PROJECT_MODULE_ID", OracleDbType.Int64)
                DBCmdWorklist.Parameters("PROJECT_MODULE_ID").Value = cbScriptWorkProjectModule.SelectedValue
                DBCmdWorklist.Parameters.Add("PRIORITY", OracleDbType.Int16)
                DBCmdWorklist.Parameters("PRIORITY").Value = scriptWorkPriority.Value
                DBCmdWorklist.Parameters.Add("PERCENT_COMPLETE", OracleDbType.Int16)
                DBCmdWorklist.Parameters("PERCENT_COMPLETE").Value = scriptWorkPercOfCompletion.Value
                ' 4000 matches the MaxLength of the description box.
                DBCmdWorklist.Parameters.Add("DESCRIPTION", OracleDbType.Varchar2, 4000)
                DBCmdWorklist.Parameters("DESCRIPTION").Value = tbScriptWorkDescription.Text
                DBCmdWorklist.Parameters.Add("ASSOCIATED_SCRIPTS", OracleDbType.Varchar2, 4000)
                DBCmdWorklist.Parameters("ASSOCIATED_SCRIPTS").Value = (StrNewScriptAssociatedList)
                DBCmdWorklist.Parameters.Add("LINK", OracleDbType.Varchar2, 4000)
                DBCmdWorklist.Parameters("LINK").Value = (scriptWorkLink.Tag)
                DBCmdWorklist.Parameters.Add("RELATED_DB_OBJECT", OracleDbType.Varchar2, 150)
                DBCmdWorklist.Parameters("RELATED_DB_OBJECT").Value = (txScriptWorkDBPackageProcedure.Text)
                DBCmdWorklist.Parameters.Add("WORK_ID", OracleDbType.Int64)
                ' Integer.Parse throws on non-numeric text, and the Catch below reports that
                ' error.
                DBCmdWorklist.Parameters("WORK_ID").Value = Integer.Parse(txtDeployScriptWorkID.Text)
            Else
                ' for a new task, we do not provide the WORK_ID; it will be provided by the Oracle sequence when new line is added in table DBMAN_WORKLIST
                ' we also need to know the project Id as the DBMAN_WORKLIST Oracle table is realtionshiped with DBMAN_PROJECTS
                DBCmdWorklist = New OracleCommand("INSERT INTO DBMAN_WORKLIST (WORK_ID, PROJECT_ID, CONTRIBUTOR_ID, WORK_TYPE_ID, PROJECT_MODULE_ID, PRIORITY, PERCENT_COMPLETE, DESCRIPTION, ASSOCIATED_SCRIPTS,LINK,RELATED_DB_OBJECT)" + _
                    "select SEQ_DBMAN_WORKLIST.NEXTVAL, :PROJECT_ID, :CONTRIBUTOR_ID, :WORK_TYPE_ID, :PROJECT_MODULE_ID, :PRIORITY, :PERCENT_COMPLETE, :DESCRIPTION, :ASSOCIATED_SCRIPTS, :LINK, :RELATED_DB_OBJECT" + _
                    " from dual", DBConnRepository)
                ' Binding is positional here too, so PROJECT_ID must be added first to match the
                ' INSERT column list.
                DBCmdWorklist.Parameters.Add("PROJECT_ID", OracleDbType.Int64)
                DBCmdWorklist.Parameters("PROJECT_ID").Value = Integer.Parse(txtDeployScriptProjectID.Text)
                DBCmdWorklist.Parameters.Add("CONTRIBUTOR_ID", OracleDbType.Int64)
                DBCmdWorklist.Parameters("CONTRIBUTOR_ID").Value = Integer.Parse(cbScriptWorkContributor.SelectedValue)
                DBCmdWorklist.Parameters.Add("WORK_TYPE_ID", OracleDbType.Int64)
                DBCmdWorklist.Parameters("WORK_TYPE_ID").Value = Integer.Parse(cbScriptWorkWorkType.SelectedValue)
                DBCmdWorklist.Parameters.Add("PROJECT_MODULE_ID", OracleDbType.Int64)
                DBCmdWorklist.Parameters("PROJECT_MODULE_ID").Value = cbScriptWorkProjectModule.SelectedValue
                DBCmdWorklist.Parameters.Add("PRIORITY", OracleDbType.Int16)
                DBCmdWorklist.Parameters("PRIORITY").Value = scriptWorkPriority.Value
                DBCmdWorklist.Parameters.Add("PERCENT_COMPLETE", OracleDbType.Int16)
                DBCmdWorklist.Parameters("PERCENT_COMPLETE").Value = scriptWorkPercOfCompletion.Value
                DBCmdWorklist.Parameters.Add("DESCRIPTION", OracleDbType.Varchar2, 4000)
                DBCmdWorklist.Parameters("DESCRIPTION").Value = tbScriptWorkDescription.Text
                DBCmdWorklist.Parameters.Add("ASSOCIATED_SCRIPTS", OracleDbType.Varchar2, 4000)
                DBCmdWorklist.Parameters("ASSOCIATED_SCRIPTS").Value = StrNewScriptAssociatedList
                DBCmdWorklist.Parameters.Add("LINK", OracleDbType.Varchar2, 4000)
                DBCmdWorklist.Parameters("LINK").Value = (scriptWorkLink.Tag)
                DBCmdWorklist.Parameters.Add("RELATED_DB_OBJECT", OracleDbType.Varchar2, 150)
                DBCmdWorklist.Parameters("RELATED_DB_OBJECT").Value = (txScriptWorkDBPackageProcedure.Text)
            End If
            ' The connection string is assigned just before each Open, so a value set on
            ' conConnectionString after construction is used. Save and discontinue share this one
            ' connection object.
            DBConnRepository.ConnectionString = conConnectionString
            DBConnRepository.Open()
            DBCmdWorklist.ExecuteNonQuery()
            DBConnRepository.Close()
            ' The main grid is refreshed before hiding so the saved row shows at once.
            Form1.fnDataGridWorklist_Refresh()
            ' The form is hidden, not disposed, so the same instance serves the next task. Only
            ' the description, script list and progress are reset below. Assignee, type, module,
            ' priority, link and work ID keep their values.
            Me.DialogResult = DialogResult.Cancel
            Me.Invalidate()
            tbScriptWorkDescription.Clear()
            DeployScriptAssociatedCheckedList.Items.Clear()
            scriptWorkPercOfCompletion.Value = 0
        Catch ex As Exception
            DBConnRepository.Close()
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try
    End Sub

    Private Sub btScriptWorkRemoveSelected_Click(sender As Object, e As EventArgs) Handles btScriptWorkRemoveSelected.Click
        With DeployScriptAssociatedCheckedList
            If .CheckedItems.Count > 0 Then
                ' This walks backwards because removing an item also shrinks CheckedItems. A
                ' forward loop would skip every second checked entry.
                For i As Integer = (.CheckedItems.Count - 1) To 0 Step -1
                    .Items.Remove(.CheckedItems(i))
                Next
            End If
        End With
    End Sub

    Private Sub btnDeployScriptDiscontinue_Click(sender As Object, e As EventArgs) Handles btnDeployScriptDiscontinue.Click
        Dim answer As Integer
        answer = MsgBox("Are you sure you want to discountinue working on this script ? It will no longer be available for deployment.", MsgBoxStyle.YesNo)
        If answer = MsgBoxResult.Yes Then
            Try
                ' Normally , this must be a task that exists in the table, since the discontinue button is used only for existing tasks
                ' Only tasks already recorded in table can be discontinued---
                DBCmdWorklist = New OracleCommand("UPDATE DBMAN_WORKLIST SET DISCONTINUED = 1, UPDATED_DATE = SYSDATE WHERE WORK_ID = :WORK_ID", DBConnRepository)
                DBCmdWorklist.Parameters.Add("WORK_ID", OracleDbType.Int64)
                DBCmdWorklist.Parameters("WORK_ID").Value = Integer.Parse(txtDeployScriptWorkID.Text)
                DBConnRepository.ConnectionString = conConnectionString
                DBConnRepository.Open()
                DBCmdWorklist.ExecuteNonQuery()
                DBConnRepository.Close()
                Form1.fnDataGridWorklist_Refresh()
            Catch ex As Exception
                DBConnRepository.Close()
                MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            End Try
        End If
        ' The form hides whether the answer was Yes or No, and also after an error.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub scriptWorkLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles scriptWorkLink.LinkClicked
        ' Only DBNull counts as an unassigned link. Any other Tag is passed to Process.Start,
        ' which opens it with the shell's default handler.
        If IsDBNull(scriptWorkLink.Tag) = True Then
            MsgBox("Link to ticket currently not assigned! Please edit the link.")
        Else
            System.Diagnostics.Process.Start(scriptWorkLink.Tag.ToString)
        End If

    End Sub

    Private Sub btNewScriptWorkEditLink_Click(sender As Object, e As EventArgs) Handles btNewScriptWorkEditLink.Click
        If IsDBNull(scriptWorkLink.Tag) = True Then
            FrmDeployScriptEditLink.txNewScriptWorkEditLink.Text = "http://"
        Else
            FrmDeployScriptEditLink.txNewScriptWorkEditLink.Text = scriptWorkLink.Tag
        End If
        ' Manual start position stops ShowDialog from replacing the Location that CenterForm sets.
        FrmDeployScriptEditLink.StartPosition = FormStartPosition.Manual
        CenterForm(FrmDeployScriptEditLink, Me)
        FrmDeployScriptEditLink.ShowDialog()
        ' The Tag takes the dialog text however the dialog was closed. It reaches the database
        ' only when Save is pressed.
        scriptWorkLink.Tag = (FrmDeployScriptEditLink.txNewScriptWorkEditLink.Text)
    End Sub

    ''' <summary>
    ''' This centres frm on the parent's client area, or on the working area of the screen holding
    ''' frm when there is no parent. For example, a client left of 100, width 800 and form width 400
    ''' gives x = 100 + (800 - 400) \ 2 = 300. Integer division drops an odd pixel.
    ''' </summary>
    Public Shared Sub CenterForm(frm As Form, Optional parent As Form = Nothing)
        Dim rect As Rectangle
        If parent IsNot Nothing Then
            rect = parent.RectangleToScreen(parent.ClientRectangle)
        Else
            rect = Screen.FromPoint(frm.Location).WorkingArea
        End If

        Dim x = rect.Left + (rect.Width - frm.Width) \ 2
        Dim y = rect.Top + (rect.Height - frm.Height) \ 2

        frm.Location = New Point(x, y)
    End Sub

    Private Sub cbScriptWorkProjectModule_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbScriptWorkProjectModule.SelectedIndexChanged
        '--- At form load, this event is called, but the form is still not visible. 
        ' => result in a null exception because the objects that will be populated have not been populated yet (data sources).
        ' So this event will only be active if the form is visible
        If Me.Visible = True Then
            ' The DeployScriptProjectModules is populated with SQL query on database or by incoming workID parameter
            For Each drProjectModules As DataRow In Form1.sDataProjectModules.Rows
                ' Every row with a matching PROJECT_MODULE_ID writes the text box, so the last
                ' match wins. A matching row whose DB_OBJECT_NAME is null empties the box.
                If drProjectModules.Item("PROJECT_MODULE_ID") = Integer.Parse(cbScriptWorkProjectModule.SelectedValue.ToString) Then
                    ' We need to find the current and matching selected module value from the comboboxes to find the related dba code,
                    ' also in the incoming parameter datatable.
                    If IsDBNull(drProjectModules.Item("DB_OBJECT_NAME")) = True Then
                        txScriptWorkDBPackageProcedure.Text = Nothing
                    Else
                        txScriptWorkDBPackageProcedure.Text = drProjectModules.Item("DB_OBJECT_NAME")
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub scriptWorkPriority_ValueChanged(sender As Object, e As EventArgs) Handles scriptWorkPriority.ValueChanged
        ' The designer limits priority to 1..5, so every reachable value has a colour.
        Select Case scriptWorkPriority.Value
            Case 1
                scriptWorkPriority.BackColor = Color.Tomato
            Case 2
                scriptWorkPriority.BackColor = Color.Yellow
            Case 3
                scriptWorkPriority.BackColor = Color.YellowGreen
            Case 4
                scriptWorkPriority.BackColor = Color.GreenYellow
            Case 5
                scriptWorkPriority.BackColor = Color.LightGreen
        End Select
    End Sub

    Private Sub btScriptWorkDBObject2Script_Click(sender As Object, e As EventArgs) Handles btScriptWorkDBObject2Script.Click
        Dim strFullPathDBObjectScriptNew As String
        Dim strEnvName, strOutputDirectory, strConnString, strEnvSchemaName As String

        Dim DBObjectScriptOptions As Tuple(Of String, String, String, String)
        'This returns a Tuple object with four values

        DBObjectScriptOptions = (Form1.fnScriptWorkDBObject2Script)
        ' The tuple order is environment name, output directory, connection string, schema name.
        ' The assignments below depend on that order.
        strEnvName = DBObjectScriptOptions.Item1
        strOutputDirectory = DBObjectScriptOptions.Item2
        strConnString = DBObjectScriptOptions.Item3
        strEnvSchemaName = DBObjectScriptOptions.Item4

        '-- 05.13.2018 For a user that wants to add a DB object (ex. procedure or trigger) 
        ' to the script of the current working task, , we provide the name of the object in the related object text box
        ' we retrieve the source text  of the object into a filename 
        ' and we add its name in the check list of associated
        ' Ask the user if he wants to fetch the object from the database
        Dim response As Integer
        Dim dtGetObjectSourceText As DataTable
        response = MessageBox.Show("Try to fetch object source " + txScriptWorkDBPackageProcedure.Text + " from " + strEnvName + " ?", "Source", MessageBoxButtons.YesNo)
        If response = DialogResult.Yes Then
            ' This uses the connection string returned from Form1.fnScriptWorkDBObject2Script, not
            ' conConnectionString. The source is read from that chosen environment and schema, not
            ' from the worklist database.
            dtGetObjectSourceText = fnGetObjectSourceTextFromDB(strConnString, Nothing, txScriptWorkDBPackageProcedure.Text, strEnvSchemaName)
            ' No rows means no source was found for that name in the schema.
            If dtGetObjectSourceText.Rows.Count > 0 Then
                ' If the object is valid or invalid, we make the file and send it to the list of selected objects
                strFullPathDBObjectScriptNew = strOutputDirectory + "\" + txScriptWorkDBPackageProcedure.Text + "_" + DateTime.Now.ToString("yyyyMMdd_HHmmss_") + strEnvName + ".sql"
                fnFormatSQLOrWriteToFile(dtGetObjectSourceText, strFullPathDBObjectScriptNew)
                ' The new file is added unchecked. Because the list is sorted, it takes its
                ' alphabetical place.
                DeployScriptAssociatedCheckedList.Items.Add(strFullPathDBObjectScriptNew, False)
            Else
                ' If there is no result then the object does not exists and we return a message
                MsgBox("The object " + txScriptWorkDBPackageProcedure.Text + " does not exist on environment " + strEnvName)
            End If
        End If

    End Sub

End Class
