' Provides a form that shows dependent database objects in a grid next to a Scintilla editor used
' as a read-only-style SQL viewer. Load styles the editor for SQL and docks it into Panel1.
' Double-clicking a grid row looks up that object's source text through the source connection,
' formats it, and writes it into the editor. Row painting tints invalid or short status cells on
' each repaint. The caller must set the public connection strings and the writer flag before the
' user double-clicks a row.
Imports System.Data.OleDb
Imports Oracle.ManagedDataAccess.Client
Imports ScintillaNET
Imports System.Data.DataTableExtensions
Imports System.Data.SqlClient
Imports System.IO
Imports System.Management
Imports System.Windows.Forms.DataVisualization.Charting


Public Class DeployManagerDependencyAnalysis
    ''' <summary>
    ''' Created with the form and only placed into Panel1 during Load, so it stays off screen until
    ''' Load runs.
    ''' </summary>
    Public TextArea As New Scintilla
    ''' <summary>
    ''' Only the value 1 allows fetching DDL; any other value, including the default 0, shows the
    ''' read-only message instead.
    ''' </summary>
    Public sDataProjectContributorIsWriter As Short
    ''' <summary>
    ''' Passed to the source-text lookup on every double-click; the target connection string is not
    ''' read by the code in this form.
    ''' </summary>
    Public conSourceConnectionString As String
    Public conTargetConnectionString As String

    Private Sub DeployManagerDependencyAnalysis_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextArea.Lexer = Lexer.Sql
        ' Reset first, then set the default font and size, then StyleClearAll copies that default
        ' into every style, so each SQL style below starts as Consolas 10 before its colour is
        ' set.
        TextArea.StyleResetDefault()

        TextArea.Styles(Style.Default).Font = "Consolas"
        TextArea.Styles(Style.Default).Size = 10


        TextArea.StyleClearAll()

        TextArea.Styles(Style.Sql.Default).ForeColor = Color.Silver
        TextArea.Styles(Style.Sql.Comment).ForeColor = Color.FromArgb(0, 128, 0)
        TextArea.Styles(Style.Sql.CommentLine).ForeColor = Color.FromArgb(0, 128, 0)
        TextArea.Styles(Style.Sql.CommentLineDoc).ForeColor = Color.FromArgb(128, 128, 128)
        TextArea.Styles(Style.Sql.Number).ForeColor = Color.Olive
        TextArea.Styles(Style.Sql.Word).ForeColor = Color.Blue
        TextArea.Styles(Style.Sql.Word2).ForeColor = Color.Blue
        TextArea.Styles(Style.Sql.String).ForeColor = Color.FromArgb(163, 21, 21)
        TextArea.Styles(Style.Sql.Character).ForeColor = Color.FromArgb(163, 21, 21)
        TextArea.Styles(Style.Sql.Operator).ForeColor = Color.DarkSlateGray


        ' Words in set 0 get the Word style and words in set 1 get the Word2 style, so both sets
        ' show in blue.
        TextArea.SetKeywords(0,
            "add alter as asc authorization backup update begin break browse bulk by cascade case check checkpoint close clustered " &
            "column commit compute constraint containstable continue create current current_date " &
                    "cursor database dbcc deallocate declare default delete deny desc disk distinct distributed double drop dump else end errlvl " &
                    "escape except exec execute exit external fetch file fillfactor for foreign freetext freetexttable from full function goto " &
                    "grant group having holdlock identity identity_insert identitycol if index insert intersect into key kill lineno load merge " &
                    "national nocheck nonclustered of off offsets on open opendatasource openquery openrowset openxml option order over " &
                    "percent plan precision primary print proc procedure public raiserror read readtext reconfigure references replication restore " &
                    "restrict return revert revoke rollback rowcount rowguidcol rule save schema " &
                    "securityaudit select semantickeyphrasetable semanticsimilaritydetailstable semanticsimilaritytable set " &
                    "setuser shutdown statistics table tablesample textsize then to top tran transaction trigger truncate union unique " &
                    "updatetext use user values varying view waitfor when where while with within group writetext")
        TextArea.SetKeywords(1, "coalesce collate contains convert number varchar2 char null not date timestamp")
        TextArea.SetKeywords(2, "all and any between cross exists in inner is join left like not null or outer pivot right some unpivot")

        ' Placeholder text that the first successful double-click clears.
        TextArea.Text = ControlChars.NewLine + "--double click on an object on the left to get it's DDL script"
        Panel1.Controls.Add(TextArea)
        TextArea.Dock = DockStyle.Fill
    End Sub
    Private Sub sDataGridDependencyComparison_CellMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles sDataGridDependencyComparison.CellMouseDoubleClick
        Dim formCurrentProgress As New MyMessageBox()
        formCurrentProgress.fnShowMessageNoSleep("Fetching DLL..", 0)
        ' The form stays disabled while the lookup runs and is re-enabled in both branches before
        ' the progress box is disposed.
        Me.Enabled = False
        Dim dtDDL As DataTable

        If sDataProjectContributorIsWriter = 1 Then
            ' Clicks on header cells report an index of -1, so they are ignored and the editor
            ' keeps its current text.
            If e.RowIndex >= 0 Then
                If e.ColumnIndex >= 0 Then
                    TextArea.ClearAll()
                    TextArea.AppendText("--Fetching DDL...please wait")
                    ' TYPE, NAME and OWNER are read from the clicked row's named grid columns.
                    dtDDL = fnGetObjectSourceTextFromDB(conSourceConnectionString, CStr(sDataGridDependencyComparison("TYPE", e.RowIndex).Value), CStr(sDataGridDependencyComparison("NAME", e.RowIndex).Value), CStr(sDataGridDependencyComparison("OWNER", e.RowIndex).Value))
                    TextArea.AppendText("....")
                    dtDDL = fnFormatSQLOrWriteToFile(dtDDL, Nothing)
                    ' Removes the "fetching" text so only the returned source remains.
                    TextArea.ClearAll()
                    ' Each row's TEXT is appended in row order, so source text split across
                    ' several rows is rebuilt as one script.
                    For Each row As DataRow In dtDDL.Rows
                        TextArea.AppendText(CStr(row("TEXT")))
                    Next
                End If
            End If
        Else
            Me.Focus()
            formCurrentProgress.fnShowMessage("You have read-only privileges for this module", 1)
        End If
        Me.Enabled = True
        formCurrentProgress.Dispose()
    End Sub

    Private Sub sDataGridDependencyComparison_RowPrePaint(sender As Object, e As DataGridViewRowPrePaintEventArgs) Handles sDataGridDependencyComparison.RowPrePaint
        Dim row As DataGridViewRow = sDataGridDependencyComparison.Rows(e.RowIndex)
        ' Nothing resets the cell to its default colour, which clears a tint left over from an
        ' earlier row that reused this style.
        row.Cells("SOURCE_STATUS").Style.BackColor = IIf(sDataGridDependencyComparison.Rows(e.RowIndex).Cells("SOURCE_STATUS").Value.ToString = "INVALID", Color.MistyRose, Nothing)


        ' The target cell is tinted when its text is under two characters or equals INVALID, so ""
        ' is tinted, while "VALID" resets the cell to its default colour.
        row.Cells("TARGET_STATUS").Style.BackColor = IIf(sDataGridDependencyComparison.Rows(e.RowIndex).Cells("TARGET_STATUS").Value.ToString.Length < 2 OrElse sDataGridDependencyComparison.Rows(e.RowIndex).Cells("TARGET_STATUS").Value = "INVALID", Color.MistyRose, Nothing)
        row = Nothing
    End Sub

End Class
