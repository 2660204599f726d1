' Extracts the DDL of one Oracle schema object from the data dictionary, along with its grants,
' and turns it into a deployable script. The object can be a package, procedure, function, view or
' table. fnGetObjectSourceTextFromDB returns rows with the columns TYPE, NAME, TEXT, LINE, ROWN
' and ROWNDESC. fnFormatSQLOrWriteToFile relies on those columns: LINE = 1 with ROWN > 1 starts a
' new statement, and ROWNDESC = 1 marks the last row of a statement, which gets a "/" terminator.
' Log appends timestamped entries to a text file under My Documents.
Imports Oracle.ManagedDataAccess.Client

Public Class DeployManagerService

    Dim cr As System.IO.StreamWriter

    ''' <summary>
    ''' The incoming writer is never used, because w is reassigned to a new append-mode writer on
    ''' every call. Each entry opens and closes the file. File.AppendText does not create folders,
    ''' so the DeployManager folder under My Documents must already exist.
    ''' </summary>
    Public Shared Sub Log(ByVal logMessage As String, ByVal w As System.IO.TextWriter)
        w = System.IO.File.AppendText(FileIO.SpecialDirectories.MyDocuments + "\DeployManager\log.txt")
        w.Write(vbNewLine + "Log Entry : ")
        w.WriteLine("{0} {1}", System.DateTime.Now.ToLongTimeString(), System.DateTime.Now.ToLongDateString())
        w.WriteLine("  :{0}", logMessage)
        w.WriteLine("-------------------------------")
        w.Close()
    End Sub

    ''' <summary>
    ''' Picks one query per object type and returns its rows as a DataTable. A Nothing type takes
    ''' the first branch, where NVL lets any object type match. A type outside PACKAGE, PROCEDURE,
    ''' FUNCTION, VIEW and TABLE matches no branch and returns the initial empty table, which has no
    ''' columns.
    ''' </summary>
    Public Shared Function fnGetObjectSourceTextFromDB(ByVal pConnectionString As String, ByVal pObjectType As String, ByVal pObjectName As String, ByVal pOwner As String)

        Dim adapter As Oracle.ManagedDataAccess.Client.OracleDataAdapter
        Dim resultDataSet As DataSet

        Dim dtReturnedSourceObjects As New DataTable("ObjectSourceResults")

        Using connection As New Oracle.ManagedDataAccess.Client.OracleConnection()
            connection.ConnectionString = pConnectionString

            If connection.State = ConnectionState.Closed Then connection.Open()

            Using command As New Oracle.ManagedDataAccess.Client.OracleCommand()
                command.Connection = connection
                command.CommandType = CommandType.Text

                ' The first query reuses :OBJECT_TYPE, :OBJECT_NAME and :OWNER_NAME several times,
                ' in a different order from Parameters.Add. Binding by name maps every occurrence
                ' to one parameter, where positional binding would not.
                command.BindByName = True

                If IsNothing(pObjectType) Or pObjectType = "PACKAGE" Or pObjectType = "PROCEDURE" Or pObjectType = "FUNCTION" Then

                    command.CommandText = "select src.TYPE," & _
                                      " src.NAME," & _
                                      " case when src.LINE = 1 then 'CREATE OR REPLACE ' else '' end" & _
                                      " || case when REGEXP_INSTR(src.TEXT, '[[:alnum:]]' ) > 0	OR REGEXP_INSTR(src.TEXT, '[[:graph:]]' ) > 0 THEN replace( trim( src.TEXT ),' ' || chr( 10 ), chr( 10 ) ) ELSE chr( 10 ) END as TEXT," & _
                                      " src.LINE," & _
                                      " row_number() over (order by src.TYPE,src.LINE) as ROWN," & _
                                      " row_number() over (PARTITION BY src.TYPE, src.NAME order by src.LINE DESC) as ROWNDESC" & _
                                      " from all_objects o" & _
                                      " iNNER JOIN all_source src ON o.OWNER = src.OWNER AND src.NAME = o.OBJECT_NAME AND o.OBJECT_TYPE = REPLACE(src.TYPE,' BODY','')" & _
                                      " WHERE o.OBJECT_TYPE = NVL(:OBJECT_TYPE,o.OBJECT_TYPE) AND OBJECT_NAME = :OBJECT_NAME" & _
                                      " AND o.OWNER = :OWNER_NAME" & _
                                      " AND NOT (TEXT LIKE '/%' AND TEXT NOT LIKE '/*%' AND LENGTH(TEXT ) < 4 ) " & vbCrLf & _
                                      "UNION ALL" & vbCrLf & _
                                      "SELECT 'ZZ_GRANT' AS TYPE, TABLE_NAME AS NAME, 'GRANT ' || privilege || ' ON ' || TABLE_NAME || ' TO ' || grantee  AS TEXT," & vbCrLf & _
                                      "ROW_NUMBER() OVER (ORDER BY GRANTEE) AS LINE," & vbCrLf & _
                                      "ROWNUM AS ROWN," & vbCrLf & _
                                      "1 AS ROWNDESC" & vbCrLf & _
                                      "FROM all_tab_privs WHERE table_schema = :OWNER_NAME AND table_name = :OBJECT_NAME AND ( TYPE = :OBJECT_TYPE OR :OBJECT_TYPE is null)" & vbCrLf & _
                                      "ORDER BY 1,4"

                    command.Parameters.Add("OBJECT_TYPE", OracleDbType.Varchar2).Value = pObjectType
                    command.Parameters.Add("OBJECT_NAME", OracleDbType.Varchar2).Value = pObjectName
                    command.Parameters.Add("OWNER_NAME", OracleDbType.Varchar2).Value = pOwner

                    adapter = New Oracle.ManagedDataAccess.Client.OracleDataAdapter(command)
                    resultDataSet = New DataSet()
                    adapter.Fill(resultDataSet)

                    ' The UNION ALL produces a single result set, so the filled DataSet holds it
                    ' as its first table.
                    dtReturnedSourceObjects = resultDataSet.Tables(0)

                ElseIf IsNothing(pObjectType) Or pObjectType = "VIEW" Then

                    ' The view text is read from a LONG column inside PL/SQL. Any error, including
                    ' no matching view, is swallowed, which leaves VAR1 null. Only the first 3900
                    ' characters are kept. When the text is null, the dual row is filtered out, so
                    ' the cursor returns only grants. Grant ROWN starts at 4, so each grant row
                    ' can open its own statement.
                    command.CommandText = vbCrLf & _
                  "DECLARE" & vbCrLf & _
                  "  VAR1 LONG;" & vbCrLf & _
                  "  VAR2 VARCHAR2(4000);" & vbCrLf & _
                  "  VAR3 VARCHAR2(4000);" & vbCrLf & _
                  "TYPE curtype IS REF CURSOR; " & vbCrLf & _
                  "P_REZULTAT  curtype; " & vbCrLf & _
                  "BEGIN" & vbCrLf & _
                  "    BEGIN" & vbCrLf & _
                  "        SELECT TEXT INTO VAR1" & vbCrLf & _
                  "        FROM all_views src" & vbCrLf & _
                  "        WHERE" & vbCrLf & _
                  "        src.VIEW_NAME = :OBJECT_NAME" & vbCrLf & _
                  "        AND src.OWNER = :P_OWNER" & vbCrLf & _
                  "        ;  " & vbCrLf & _
                  "    EXCEPTION WHEN OTHERS THEN " & vbCrLf & _
                  "        NULL;" & vbCrLf & _
                  "    END;" & vbCrLf & _
                  "VAR2 := SUBSTR(VAR1, 1, 3900);" & vbCrLf & _
                  "--VAR3 := SUBSTR(VAR1, 3901, 4000);" & vbCrLf & _
                  "" & vbCrLf & _
                  "" & vbCrLf & _
                  "OPEN :P_REZULTAT FOR	" & vbCrLf & _
                  "    SELECT 'VIEW' as TYPE, :OBJECT_NAME AS NAME, " & vbCrLf & _
                  "    'CREATE OR REPLACE VIEW ' || :OBJECT_NAME || ' AS" & vbCrLf & _
                  "' || VAR2 AS TEXT," & vbCrLf & _
                  "    1 AS LINE," & vbCrLf & _
                  "    1 AS ROWN," & vbCrLf & _
                  "    1 AS ROWNDESC" & vbCrLf & _
                  "    FROM" & vbCrLf & _
                  "    dual" & vbCrLf & _
                  "    where VAR2 is not null" & vbCrLf & _
                  "" & vbCrLf & _
                  "    UNION ALL" & vbCrLf & _
                  "" & vbCrLf & _
                  "    SELECT 'ZZ_GRANT' AS TYPE, TABLE_NAME AS NAME, 'GRANT ' || privilege || ' ON ' || TABLE_NAME || ' TO ' || grantee  AS TEXT," & vbCrLf & _
                  "    ROW_NUMBER() OVER (ORDER BY GRANTEE) AS LINE," & vbCrLf & _
                  "    3+ROWNUM AS ROWN," & vbCrLf & _
                  "    1 AS ROWNDESC" & vbCrLf & _
                  "    FROM all_tab_privs WHERE table_schema = :P_OWNER AND table_name = :OBJECT_NAME AND TYPE = 'VIEW'" & vbCrLf & _
                  ";" & vbCrLf & _
                  "" & vbCrLf & _
                  "END;" & vbCrLf

                    ' Adding the parameters in this order is fine because binding is by name.
                    ' P_REZULTAT is the output ref cursor that the block opens with the combined
                    ' result.
                    command.Parameters.Add("P_OWNER", OracleDbType.Varchar2, pOwner, ParameterDirection.Input)
                    command.Parameters.Add("OBJECT_NAME", OracleDbType.Varchar2, pObjectName, ParameterDirection.Input)
                    command.Parameters.Add("P_REZULTAT", OracleDbType.RefCursor, DBNull.Value, ParameterDirection.Output)

                    ' ExecuteNonQuery runs the anonymous block. The rows come back only through
                    ' the ref cursor output parameter, not as a result set of the command.
                    command.ExecuteNonQuery()

                    Try

                        Dim rdr As Oracle.ManagedDataAccess.Client.OracleDataReader

                        ' Value is read late-bound as an Oracle ref cursor, and GetDataReader
                        ' exposes the opened cursor as a reader.
                        rdr = CType(command.Parameters("P_REZULTAT").Value.GetDataReader(), Oracle.ManagedDataAccess.Client.OracleDataReader)

                        ' The table starts without columns, so Load builds them from the cursor's
                        ' schema: TYPE, NAME, TEXT, LINE, ROWN and ROWNDESC.
                        dtReturnedSourceObjects.Load(rdr)

                    Catch ex As Exception

                        ' A failure while reading the cursor is reported to the user rather than
                        ' thrown. The caller then gets the still-empty table.
                        MsgBox("No results for object " & pOwner & "." & pObjectName & " on source connection. Could not fetch DDL query.")

                    End Try

                ElseIf pObjectType = "TABLE" Then

                    ' DURATION is non-null only for global temporary tables. SYS$SESSION maps to
                    ' ON COMMIT PRESERVE ROWS and anything else to DELETE ROWS. DATA_LENGTH is
                    ' appended to types containing CHAR and to RAW, precision and scale to NUMBER.
                    ' rtrim removes the comma after the last column.
                    command.CommandText = vbCrLf & _
                   "DECLARE TYPE curtype IS REF CURSOR; " & vbCrLf & _
                   "P_REZULTAT  curtype; " & vbCrLf & _
                   "	vquery VARCHAR2(32000);" & vbCrLf & _
                   "BEGIN" & vbCrLf & _
                   "	vquery:='';" & vbCrLf & _
                   "" & vbCrLf & _
                   "FOR t IN " & vbCrLf & _
                   "(" & vbCrLf & _
                   "select" & vbCrLf & _
                   "	t.OWNER," & vbCrLf & _
                   "	t.TABLE_NAME," & vbCrLf & _
                   "	t.DURATION," & vbCrLf & _
                   "	'CREATE' || CASE WHEN DURATION IS NOT NULL THEN ' GLOBAL TEMPORARY' ELSE '' END || ' TABLE ' || t.TABLE_NAME || ' ( ' AS QUERY_PART_I," & vbCrLf & _
                   "CASE WHEN DURATION IS NOT NULL THEN 'ON COMMIT ' || CASE WHEN t.DURATION = 'SYS$SESSION' THEN 'PRESERVE' ELSE 'DELETE' END || ' ROWS' ELSE '' END AS QUERY_PART_III" & vbCrLf & _
                   "from" & vbCrLf & _
                   "	all_tables t" & vbCrLf & _
                   "WHERE" & vbCrLf & _
                   "	t.OWNER = :P_OWNER and t.TABLE_NAME = :P_TABLE_NAME" & vbCrLf & _
                   ")" & vbCrLf & _
                   "LOOP" & vbCrLf & _
                   "vquery:='" & vbCrLf & _
                   "    -------- ' || t.TABLE_NAME || ' --------" & vbCrLf & _
                   "';" & vbCrLf & _
                   "	" & vbCrLf & _
                   "	vquery:= vquery || t.QUERY_PART_I;" & vbCrLf & _
                   "	" & vbCrLf & _
                   "	FOR c IN " & vbCrLf & _
                   "	(" & vbCrLf & _
                   "		select" & vbCrLf & _
                   "			c.TABLE_NAME," & vbCrLf & _
                   "			c.COLUMN_NAME," & vbCrLf & _
                   "			c.DATA_TYPE," & vbCrLf & _
                   "			c.DATA_LENGTH," & vbCrLf & _
                   "			c.DATA_PRECISION," & vbCrLf & _
                   "			c.DATA_SCALE," & vbCrLf & _
                   "			c.DATA_DEFAULT," & vbCrLf & _
                   "			c.NULLABLE" & vbCrLf & _
                   "		from" & vbCrLf & _
                   "			all_tab_columns c " & vbCrLf & _
                   "		WHERE" & vbCrLf & _
                   "			c.TABLE_NAME = t.TABLE_NAME and c.owner = t.OWNER" & vbCrLf & _
                   "		ORDER BY " & vbCrLf & _
                   "			c.TABLE_NAME," & vbCrLf & _
                   "			c.COLUMN_ID" & vbCrLf & _
                   "	)" & vbCrLf & _
                   "	LOOP" & vbCrLf & _
                   "vquery:= vquery || '" & vbCrLf & _
                   "    ' || c.COLUMN_NAME || ' ' || c.DATA_TYPE || case when c.DATA_TYPE like '%CHAR%' or c.DATA_TYPE = 'RAW' then '(' || c.DATA_LENGTH || ')' when c.DATA_TYPE = 'NUMBER' and c.DATA_SCALE is not null then '(' || NVL(TO_CHAR(c.DATA_PRECISION), '*') || ',' || c.DATA_SCALE || ')' END " & vbCrLf & _
                   "|| case when c.DATA_DEFAULT is not null then ' DEFAULT ' || c.DATA_DEFAULT else '' end || ' '  || case when c.NULLABLE = 'N' then 'NOT NULL' else '' end" & vbCrLf & _
                   "|| ',' ;" & vbCrLf & _
                   "	  " & vbCrLf & _
                   "		" & vbCrLf & _
                   "	" & vbCrLf & _
                   "	END LOOP;" & vbCrLf & _
                   "	vquery:= rtrim(vquery,',');" & vbCrLf & _
                   "" & vbCrLf & _
                   "vquery:= vquery || '" & vbCrLf & _
                   ") ' || t.QUERY_PART_III;	  " & vbCrLf & _
                   "	" & vbCrLf & _
                   "	OPEN :P_REZULTAT FOR	" & vbCrLf & _
                   "	select" & vbCrLf & _
                   "*" & vbCrLf & _
                   "from" & vbCrLf & _
                   "(" & vbCrLf & _
                   "SELECT 'TABLE' AS TYPE, t.TABLE_NAME AS NAME, vquery AS TEXT, 1 AS LINE, 1 AS ROWN, 1 AS ROWNDESC FROM DUAL UNION ALL" & vbCrLf & _
                   "	" & vbCrLf & _
                   "	" & vbCrLf & _
                   "select" & vbCrLf & _
                   "	'TABLE' AS TYPE, c.TABLE_NAME AS NAME, 'ALTER TABLE ' || c.TABLE_NAME || ' ADD CONSTRAINT ' || c.CONSTRAINT_NAME || ' PRIMARY KEY (' || c.TEXT || ')' AS TEXT, " & vbCrLf & _
                   "	1 AS LINE, 2 AS ROWN, 1 AS ROWNDESC	  " & vbCrLf & _
                   "FROM" & vbCrLf & _
                   "(" & vbCrLf & _
                   "	SELECT " & vbCrLf & _
                   "		ccol.TABLE_NAME, ccol.CONSTRAINT_NAME,	 LISTAGG(ccol.COLUMN_NAME, ', ') WITHIN GROUP (ORDER BY ccol.POSITION) AS TEXT" & vbCrLf & _
                   "	from" & vbCrLf & _
                   "	all_constraints c" & vbCrLf & _
                   "	LEFT JOIN all_cons_columns ccol ON ccol.OWNER = c.OWNER AND c.TABLE_NAME = ccol.TABLE_NAME AND ccol.CONSTRAINT_NAME = c.CONSTRAINT_NAME" & vbCrLf & _
                   "	WHERE" & vbCrLf & _
                   "	    c.OWNER = t.OWNER" & vbCrLf & _
                   "	    AND c.CONSTRAINT_TYPE = 'P'" & vbCrLf & _
                   "	    and c.TABLE_NAME = t.TABLE_NAME" & vbCrLf & _
                   "    GROUP BY ccol.TABLE_NAME, ccol.CONSTRAINT_NAME" & vbCrLf & _
                   ")c" & vbCrLf & _
                   "" & vbCrLf & _
                   "UNION ALL" & vbCrLf & _
                   "SELECT 'ZZ_GRANT' AS TYPE, TABLE_NAME AS NAME, 'GRANT ' || privilege || ' ON ' || TABLE_NAME || ' TO ' || grantee  AS TEXT," & vbCrLf & _
                   "ROW_NUMBER() OVER (ORDER BY GRANTEE) AS LINE," & vbCrLf & _
                   "3+ROWNUM AS ROWN," & vbCrLf & _
                   "1 AS ROWNDESC" & vbCrLf & _
                   "FROM all_tab_privs WHERE table_schema = :P_OWNER AND table_name = :P_TABLE_NAME AND TYPE = 'TABLE'" & vbCrLf & _
                   "" & vbCrLf & _
                   ") ORDER BY ROWN;" & vbCrLf & _
                   "END LOOP;" & vbCrLf & _
                   "END;" & vbCrLf

                    ' The block opens P_REZULTAT inside the loop over matching tables, so it is
                    ' only opened when the owner/name pair exists in all_tables. The cursor orders
                    ' three kinds of row by ROWN. The full CREATE TABLE built in vquery is ROWN 1.
                    ' The primary key ALTER TABLE, with its columns joined by LISTAGG in
                    ' constraint position order, is ROWN 2. Grants follow as 3 + ROWNUM. Every row
                    ' has ROWNDESC 1, so each becomes a separate statement ending in "/".
                    command.Parameters.Add("P_OWNER", OracleDbType.Varchar2, pOwner, ParameterDirection.Input)
                    command.Parameters.Add("P_TABLE_NAME", OracleDbType.Varchar2, pObjectName, ParameterDirection.Input)
                    command.Parameters.Add("P_REZULTAT", OracleDbType.RefCursor, DBNull.Value, ParameterDirection.Output)

                    ' As in the view branch, this only executes the block; the rows are fetched
                    ' afterwards from the output cursor.
                    command.ExecuteNonQuery()

                    Try

                        Dim rdr As Oracle.ManagedDataAccess.Client.OracleDataReader

                        ' Same late-bound conversion of the ref cursor to a reader as in the view
                        ' branch.
                        rdr = CType(command.Parameters("P_REZULTAT").Value.GetDataReader(), Oracle.ManagedDataAccess.Client.OracleDataReader)

                        dtReturnedSourceObjects.Load(rdr)

                    Catch ex As Exception
                        ' Failures while fetching the table DDL are shown to the user and leave
                        ' the returned table empty.
                        MsgBox("No results for object " & pOwner & "." & pObjectName & " on source connection. Could not fetch DDL query.")
                    End Try

                End If

                ' Returning inside both Using blocks disposes the command and the connection once
                ' the table has been handed back.
                Return dtReturnedSourceObjects
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Has two modes: a non-Nothing file name writes the script to that file, and Nothing builds an
    ''' ID/TEXT table. The file path has no Return, so the function yields Nothing in that mode.
    ''' </summary>
    Public Shared Function fnFormatSQLOrWriteToFile(ByVal sTable As DataTable, ByVal sFilename As String)

        Dim sTableReturn As New DataTable
        ' UTF-8 without a byte order mark keeps every character of the source.
        Dim encoding = New System.Text.UTF8Encoding(False)

        If Not IsNothing(sFilename) Then

            Using writer As System.IO.StreamWriter = New System.IO.StreamWriter(sFilename, False, encoding)

                For Each row As DataRow In sTable.Rows

                    If row("ROWN") > 1 And row("LINE") = 1 Then
                        writer.Write((Environment.NewLine + Environment.NewLine + row("TEXT").Replace(vbLf, Environment.NewLine)).Replace(vbCr, "") + If(row("ROWNDESC") = 1, vbLf & "/" & vbLf, ""))
                    Else
                        ' Continuation rows get no separator, so line breaks in the script come
                        ' only from the TEXT values themselves.
                        writer.Write((row("TEXT").Replace(vbLf, Environment.NewLine)).Replace(vbCr, "") + If(row("ROWNDESC") = 1, vbLf & "/" & vbLf, ""))
                    End If

                Next
                writer.Close()
            End Using
        Else

            ' Both columns are added by name only. The auto-increment ID numbers rows in the order
            ' they are added.
            sTableReturn.Columns.Add("ID")
            sTableReturn.Columns.Add("TEXT")
            sTableReturn.Columns.Item(0).AutoIncrement = True

            Dim k As Integer

            For k = 0 To sTable.Rows.Count - 1

                Dim newRow As DataRow = sTableReturn.NewRow()

                ' Grid output adds a single leading newline instead of two. GRANT and ALTER TABLE
                ' rows are excluded from that separation, so they follow the previous statement
                ' directly. Like is VB pattern matching, where * matches any trailing text.
                If sTable.Rows(k).Item("ROWN") > 1 And sTable.Rows(k).Item("LINE") = 1 _
                    And Not (sTable.Rows(k).Item("TEXT") Like "GRANT*" Or sTable.Rows(k).Item("TEXT") Like "ALTER TABLE*") Then

                    ' Uses the same CR/LF normalisation and "/" terminator as the file mode, so
                    ' both outputs split statements identically.
                    newRow("TEXT") = (Environment.NewLine + sTable.Rows(k).Item("TEXT").Replace(vbLf, Environment.NewLine)).Replace(vbCr, "") + If(sTable.Rows(k).Item("ROWNDESC") = 1, vbLf & "/" & vbLf, "")
                Else
                    newRow("TEXT") = (sTable.Rows(k).Item("TEXT").Replace(vbLf, Environment.NewLine)).Replace(vbCr, "") + If(sTable.Rows(k).Item("ROWNDESC") = 1, vbLf & "/" & vbLf, "")

                End If

                ' NewRow only creates the row; Add appends it and assigns its ID.
                sTableReturn.Rows.Add(newRow)

            Next

            ' One output row is produced per input row, in the input's order.
            Return sTableReturn
        End If


    End Function

End Class
