Imports System.ComponentModel
Imports System.Drawing
Imports DeployManager

''' <summary>
''' Drives the main form's script worklist and its work item dialog against the repository, then
''' checks both the stored rows and what the grid shows.
''' </summary>
Public Class WorklistTests

    Private Const Repo As String = ProgramHarness.RepoConnection

    ' Runs the action on the work item dialog when it shows, then closes it if it stays open.
    Private Shared Sub OnWorkItem(ByVal h As ProgramHarness, ByVal action As Action(Of DeployManagerScriptWorkNew))
        ' The handler is registered before the click that opens the dialog. A DialogResult still
        ' at None means the action left the dialog open, so Close is clicked to end it.
        h.OnDialog(Of DeployManagerScriptWorkNew)(Sub(d)
                                                      action(d)
                                                      If d.DialogResult = DialogResult.None Then d.btnDeployScriptClose.PerformClick()
                                                  End Sub)
    End Sub

    ''' <summary>
    ''' Returns the cell values of one column in display order, so the assertions check the grid's
    ''' sort as well as its content. An empty grid gives an empty array.
    ''' </summary>
    Private Shared Function Column(ByVal grid As DataGridView, ByVal name As String) As Object()
        Return grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(name).Value).ToArray()
    End Function

    ' A second module and contributor, and six items of the default project (id, description,
    ' contributor, module, priority, percent, days since the update, days since the DEV deploy, discontinued).
    Private Shared Function StartWithItems(ByVal h As ProgramHarness) As Form1
        Dim main As Form1 = h.StartProgram()
        h.Query(Repo, "INSERT INTO DBMAN_PROJECT_MODULES (PROJECT_MODULE_ID, PROJECT_ID, MODULE, SUBMODULE, IS_ACTIVE) VALUES (2, 1, 'Billing', 'Invoices', 1)")
        h.Query(Repo, "INSERT INTO DBMAN_CONTRIBUTORS (CONTRIBUTOR_ID, LOGIN, CONTRIBUTOR_INITIALS, IS_ACTIVE) VALUES (2, 'X\alice', 'al', 1)")
        ' Reading row A: id 1, contributor 1, module 1, priority 2, 40 percent, updated 1 day ago,
        ' no DEV deploy, not discontinued. C is the only item with a DEV deploy date (9 days ago),
        ' D is 100 percent complete, E is discontinued and F belongs to contributor 2.
        For Each i In {({1, "A", 1, 1, 2, 40, 1, -1, 0}), ({2, "B", 1, 1, 1, 0, 2, -1, 0}), ({3, "C", 1, 1, 2, 0, 10, 9, 0}),
                       ({4, "D", 1, 2, 1, 100, 4, -1, 0}), ({5, "E", 1, 1, 5, 0, 3, -1, 1}), ({6, "F", 2, 1, 1, 0, 1, -1, 0})}
            ' The values are Objects, so the day offsets are negated late bound, and a DEV offset
            ' of -1 is stored as NULL rather than a date.
            h.Query(Repo, "INSERT INTO DBMAN_WORKLIST (WORK_ID, PROJECT_ID, DESCRIPTION, CONTRIBUTOR_ID, PROJECT_MODULE_ID, PRIORITY, PERCENT_COMPLETE, UPDATED_DATE, DATE_DEPLOY_DEV, DISCONTINUED, WORK_TYPE_ID) VALUES (:1, 1, :2, :3, :4, :5, :6, :7, :8, :9, 1)",
                    i(0), i(1), i(2), i(3), i(4), i(5), Date.Now.AddDays(-i(6)), If(i(7) < 0, DBNull.Value, CObj(Date.Now.AddDays(-i(7)))), i(8))
        Next
        main.rbScripts.Checked = True
        Return main
    End Function

    <Fact>
    Public Sub WorkItemDialogCreatesEditsAndDiscontinuesItemsInTheGrid()
        Using h As New ProgramHarness
            Dim main As Form1 = h.StartProgram()
            main.rbScripts.Checked = True
            Dim grid = main.DataGridViewScripts
            Dim linkShown As String = Nothing
            ' The link dialog is handled too, so the default text it shows on opening can be
            ' checked later.
            h.OnDialog(Of DeployManagerScriptEditLink)(Sub(l)
                                                          linkShown = l.txNewScriptWorkEditLink.Text
                                                          l.txNewScriptWorkEditLink.Text = "http://tickets/42"
                                                          l.Close()
                                                      End Sub)
            OnWorkItem(h, Sub(d)
                              ' This first Save runs before any description is entered, which
                              ' gives the empty description message while the dialog stays open
                              ' for the steps below.
                              d.btnDeployScriptSave.PerformClick()
                              d.tbScriptWorkDescription.Text = "Fix login"
                              d.scriptWorkPriority.Value = 1
                              d.scriptWorkPercOfCompletion.Value = 30
                              ' Each name is added by raising FileOk. The stored value puts a.sql
                              ' before b.sql even though b.sql was added first, and c.sql is
                              ' absent, so the item checked at index 2 is the one removed.
                              For Each f In {"b.sql", "c.sql", "a.sql"}
                                  d.OpenFileDialog1.FileName = f
                                  ProgramHarness.Raise(d.OpenFileDialog1, "OnFileOk", New CancelEventArgs())
                              Next
                              d.DeployScriptAssociatedCheckedList.SelectedIndex = 2
                              d.DeployScriptAssociatedCheckedList.SetItemChecked(2, True)
                              d.btScriptWorkRemoveSelected.PerformClick()
                              d.btNewScriptWorkEditLink.PerformClick()
                              d.btnDeployScriptSave.PerformClick()
                          End Sub)
            main.btnNewScriptWork.PerformClick()
            Assert.Contains("Description must not be empty!", h.Messages)
            Assert.Equal("http://", linkShown)
            Dim row = h.Query(Repo, "SELECT * FROM DBMAN_WORKLIST").Rows(0)
            ' CONTRIBUTOR_ID 1 is the contributor registered for the user who started the program.
            Assert.Equal({"Fix login", "1", "30", "a.sql" & Environment.NewLine & "b.sql", "http://tickets/42", "1"}, {"DESCRIPTION", "PRIORITY", "PERCENT_COMPLETE", "ASSOCIATED_SCRIPTS", "LINK", "CONTRIBUTOR_ID"}.Select(Function(c) CStr(row(c))).ToArray())
            Assert.True(main.Enabled)
            Assert.Equal({"General - Main"}, Column(grid, "MODULE"))
            ' The 30 stored as percent complete shows in the grid as the fraction 0.3.
            Assert.Equal({0.3}, Column(grid, "PERCENT_COMPLETE"))

            OnWorkItem(h, Sub(d)
                              d.tbScriptWorkDescription.Text = "Write report"
                              d.scriptWorkPriority.Value = 3
                              d.btnDeployScriptSave.PerformClick()
                          End Sub)
            main.btnNewScriptWork.PerformClick()
            ' The new item has priority 3, so it sorts after the priority 1 item.
            Assert.Equal({"Fix login", "Write report"}, Column(grid, "DESCRIPTION"))

            ' A double-click fills the dialog from the row; saving updates that item.
            Dim shown As String = Nothing
            OnWorkItem(h, Sub(d)
                              ' The count of 2 comes from the two script files left after the
                              ' removal.
                              shown = d.txtDeployScriptWorkID.Text & " " & d.cbScriptWorkContributor.Text & " " & d.DeployScriptAssociatedCheckedList.Items.Count
                              d.tbScriptWorkDescription.Text = "Fix login v2"
                              d.scriptWorkPercOfCompletion.Value = 60
                              d.btnDeployScriptSave.PerformClick()
                          End Sub)
            ProgramHarness.DoubleClickCell(grid, "DESCRIPTION", 0)
            Assert.Equal("1 " & main.filterContributor.Text & " 2", shown)
            Assert.Equal({"Fix login v2", "Write report"}, Column(grid, "DESCRIPTION"))
            Assert.Equal({0.6, 0.0}, Column(grid, "PERCENT_COMPLETE"))
            ' Editing the item through the dialog leaves its contributor unchanged.
            Assert.Equal("1", CStr(h.Query(Repo, "SELECT CONTRIBUTOR_ID FROM DBMAN_WORKLIST WHERE WORK_ID = 1").Rows(0)(0)))

            OnWorkItem(h, Sub(d) d.btnDeployScriptDiscontinue.PerformClick())
            ' Row 1 is "Write report" (WORK_ID 2). Once it is discontinued, the grid's default New
            ' status no longer shows it.
            ProgramHarness.DoubleClickCell(grid, "DESCRIPTION", 1)
            Assert.Equal({"Fix login v2"}, Column(grid, "DESCRIPTION"))
            Assert.Equal("1", CStr(h.Query(Repo, "SELECT DISCONTINUED FROM DBMAN_WORKLIST WHERE WORK_ID = 2").Rows(0)(0)))
            Assert.True(main.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub SaveThatFailsLeavesTheDialogReadyForTheNextItem()
        Using h As New ProgramHarness
            Dim main As Form1 = h.StartProgram()
            main.rbScripts.Checked = True
            ' An item stored without the sequence holds the id the sequence gives next, so saving a new item fails.
            h.Query(Repo, "INSERT INTO DBMAN_WORKLIST (WORK_ID, PROJECT_ID, CONTRIBUTOR_ID, WORK_TYPE_ID, PROJECT_MODULE_ID, PRIORITY, PERCENT_COMPLETE, DESCRIPTION) VALUES (1, 1, 1, 1, 1, 3, 0, 'Imported')")
            ' The refresh puts the directly inserted row into the grid, so it can be
            ' double-clicked below.
            main.fnDataGridWorklist_Refresh()
            OnWorkItem(h, Sub(d)
                              d.tbScriptWorkDescription.Text = "Fix login"
                              d.btnDeployScriptSave.PerformClick()
                          End Sub)
            main.btnNewScriptWork.PerformClick()
            ' The save fails on the unique id, and the database error text reaches the user as a
            ' message.
            Assert.Contains(h.Messages, Function(m) m.StartsWith("ORA-00001"))
            ' The same dialog then saves an edit of the stored item (and is closed should that fail too).
            OnWorkItem(h, Sub(d)
                              d.tbScriptWorkDescription.Text = "Imported v2"
                              d.btnDeployScriptSave.PerformClick()
                              d.btnDeployScriptClose.PerformClick()
                          End Sub)
            ProgramHarness.DoubleClickCell(main.DataGridViewScripts, "DESCRIPTION", 0)
            Assert.Equal("Imported v2", h.Query(Repo, "SELECT DESCRIPTION FROM DBMAN_WORKLIST").Rows(0)(0))
        End Using
    End Sub

    <Fact>
    Public Sub GridRefreshShowsStatusesSortedWithPriorityColoursAndProgress()
        Using h As New ProgramHarness
            Dim main As Form1 = StartWithItems(h)
            Dim grid = main.DataGridViewScripts
            main.btnRefreshScriptWorkGrid.PerformClick()
            ' Status New: the other contributor's, completed and discontinued items stay out; priority first, then newest.
            Assert.Equal({"B", "A", "C"}, Column(grid, "DESCRIPTION"))
            Assert.Equal({0.0, 0.4, 0.0}, Column(grid, "PERCENT_COMPLETE"))
            Assert.IsType(Of DataGridViewPercentageColumn.DataGridViewPercentageColumn)(grid.Columns("PERCENT_COMPLETE"))
            ' Indexes 1 and 3 pick the statuses that hold the completed item D and the
            ' discontinued item E.
            main.filterStatus.SelectedIndex = 1
            Assert.Equal({"D"}, Column(grid, "DESCRIPTION"))
            main.filterStatus.SelectedIndex = 3
            Assert.Equal({"E"}, Column(grid, "DESCRIPTION"))
            ' All statuses, with a status other than New chosen: newest first.
            main.filterStatusesAllchk.Checked = True
            main.btnRefreshScriptWorkGrid.PerformClick()
            ' Ordered by last update: A 1 day ago, B 2, E 3, D 4, C 10. F still stays out as the
            ' other contributor's item.
            Assert.Equal({"A", "B", "E", "D", "C"}, Column(grid, "DESCRIPTION"))
            grid.Refresh()
            ' The colours follow priority: 1 is MistyRose, 2 is LemonChiffon and 5 is
            ' MediumSeaGreen. Refresh repaints the grid before the cell styles are read.
            Assert.Equal({Color.LemonChiffon, Color.MistyRose, Color.MediumSeaGreen, Color.MistyRose, Color.LemonChiffon}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("PRIORITY").Style.BackColor))
            ' An item without a priority takes the last colour and opens with the lowest priority.
            h.Query(Repo, "INSERT INTO DBMAN_WORKLIST (WORK_ID, PROJECT_ID, DESCRIPTION, CONTRIBUTOR_ID, PROJECT_MODULE_ID, WORK_TYPE_ID) VALUES (7, 1, 'G', 1, 1, 1)")
            main.btnRefreshScriptWorkGrid.PerformClick()
            grid.Refresh()
            Assert.Equal(Color.MediumSeaGreen, grid.Rows(0).Cells("PRIORITY").Style.BackColor)
            Dim priority As Decimal
            OnWorkItem(h, Sub(d) priority = d.scriptWorkPriority.Value)
            ProgramHarness.DoubleClickCell(grid, "DESCRIPTION", 0)
            Assert.Equal(5D, priority)
        End Using
    End Sub

    <Fact>
    Public Sub ModuleAndDateFiltersNarrowTheGrid()
        Using h As New ProgramHarness
            Dim main As Form1 = StartWithItems(h)
            Dim grid = main.DataGridViewScripts
            ' The status filter is still at New, so the sort stays priority first, then newest.
            main.filterStatusesAllchk.Checked = True
            main.filterModuleWithAll.Checked = False
            main.filterModule.SelectedIndex = main.filterModule.FindStringExact("General - Main")
            main.btnRefreshScriptWorkGrid.PerformClick()
            ' D is in the Billing module and F belongs to the other contributor. The rest sort B
            ' (priority 1), A and C (priority 2, A newer), then E (priority 5).
            Assert.Equal({"B", "A", "C", "E"}, Column(grid, "DESCRIPTION"))
            main.filterModuleWithAll.Checked = True
            main.filterLastUpd7.PerformClick()
            main.btnRefreshScriptWorkGrid.PerformClick()
            ' C, updated 10 days ago, falls outside seven days. B comes before D because both have
            ' priority 1 and B was updated 2 days ago against D's 4.
            Assert.Equal({"B", "D", "A", "E"}, Column(grid, "DESCRIPTION"))
            main.filterLastUpdDateFrom.Checked = False
            main.filterLastUpdDateTo.Value = Date.Now.AddDays(-5)
            main.filterLastUpdDateTo.Checked = True
            main.btnRefreshScriptWorkGrid.PerformClick()
            ' With only the upper bound of 5 days ago set, C is the only item updated earlier than
            ' that.
            Assert.Equal({"C"}, Column(grid, "DESCRIPTION"))
            main.filterLastUpdDateTo.Checked = False
            main.filterDEVDeployDateFrom.Value = Date.Now.AddDays(-20)
            main.filterDEVDeployDateFrom.Checked = True
            main.btnRefreshScriptWorkGrid.PerformClick()
            ' C, deployed to DEV 9 days ago, is the only item with a DEV date, and it lies after
            ' the lower bound of 20 days ago.
            Assert.Equal({"C"}, Column(grid, "DESCRIPTION"))
            main.filterDEVDeployDateTo.Value = Date.Now.AddDays(-15)
            main.filterDEVDeployDateTo.Checked = True
            main.btnRefreshScriptWorkGrid.PerformClick()
            ' An upper bound of 15 days ago falls before C's DEV deploy 9 days ago, so no item is
            ' left.
            Assert.Empty(Column(grid, "DESCRIPTION"))
        End Using
    End Sub

End Class
