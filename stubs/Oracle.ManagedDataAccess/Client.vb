' Stands in for ODP.NET (Oracle.ManagedDataAccess.Client / .Types): the ADO.NET classes the program calls.
Imports System.Data.Common
Imports System.Globalization

Namespace Oracle.ManagedDataAccess.Client

    ''' <summary>
    ''' Imitates the ODP.NET client classes on top of an in-process session. A connection reads its
    ''' connection string and opens an OracleSession on Open, and transactions and commands run
    ''' through that session. Each command's whole result is read when it runs and then handed to a
    ''' data reader. Parameters convert their values to the engine's form on the way in and back to
    ''' .NET types on the way out.
    ''' </summary>
    Public Enum OracleDbType
        [Char] = 104
        Clob = 105
        [Date] = 106
        Int16 = 111
        Int32 = 112
        Int64 = 113
        RefCursor = 121
        Varchar2 = 126
    End Enum

    <Serializable>
    Public NotInheritable Class OracleException
        Inherits DbException
        Public ReadOnly Property Number As Integer
        Friend Sub New(number As Integer, message As String)
            MyBase.New("ORA-" & number.ToString("00000") & ": " & message)
            Me.Number = number
        End Sub
    End Class

    Public NotInheritable Class OracleConnection
        Inherits DbConnection
        Friend Session As OracleSession
        Public Overrides Property ConnectionString As String = ""
        ''' <summary>
        ''' A fixed string in this stub, even while the connection is closed; ODP.NET reports the
        ''' version of the connected server and throws when the connection is not open.
        ''' </summary>
        Public Overrides ReadOnly Property ServerVersion As String = "19.0.0.0.0"

        Public Sub New()
        End Sub
        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        ' A value of the connection string ("Key=Value;..."), keys in any case.
        Private Function Part(ParamArray keys() As String) As String
            For Each kv In If(ConnectionString, "").Split(";"c)
                Dim i = kv.IndexOf("="c)
                If i > 0 AndAlso keys.Contains(kv.Substring(0, i).Trim().ToUpperInvariant()) Then Return kv.Substring(i + 1).Trim()
            Next
            Return Nothing
        End Function

        Public Overrides ReadOnly Property Database As String
            Get
                Return If(Session Is Nothing, "", Session.DatabaseName)
            End Get
        End Property
        Public Overrides ReadOnly Property DataSource As String
            Get
                Return If(Part("DATA SOURCE"), "")
            End Get
        End Property
        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return If(Session Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        Public Overrides Sub Open()
            If Session IsNot Nothing Then Throw New InvalidOperationException("Connection is already open")
            Session = New OracleSession(Part("DATA SOURCE", "DATASOURCE"), Part("USER ID", "USERID", "UID"), Part("PASSWORD", "PWD"))
            OnStateChange(New StateChangeEventArgs(ConnectionState.Closed, ConnectionState.Open))
        End Sub
        Public Overrides Sub Close()
            If Session Is Nothing Then Return
            Session.Dispose() : Session = Nothing
            OnStateChange(New StateChangeEventArgs(ConnectionState.Open, ConnectionState.Closed))
        End Sub
        Public Overrides Sub ChangeDatabase(databaseName As String)
            Throw New NotSupportedException()
        End Sub

        Public Shadows Function BeginTransaction() As OracleTransaction
            Return BeginTransaction(IsolationLevel.ReadCommitted)
        End Function
        ''' <summary>
        ''' Any isolation level is accepted here and only stored on the transaction; ODP.NET
        ''' supports only ReadCommitted and Serializable and rejects other levels.
        ''' </summary>
        Public Shadows Function BeginTransaction(isolationLevel As IsolationLevel) As OracleTransaction
            If Session Is Nothing Then Throw New InvalidOperationException("Connection must be open for this operation")
            If Session.TxnOpen Then Throw New InvalidOperationException("Connection is already part of a local or a distributed transaction")
            Session.Exec("BEGIN IMMEDIATE") : Session.TxnOpen = True
            Return New OracleTransaction(Me, isolationLevel)
        End Function
        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Return BeginTransaction(isolationLevel)
        End Function
        Public Shadows Function CreateCommand() As OracleCommand
            Return New OracleCommand With {.Connection = Me}
        End Function
        Protected Overrides Function CreateDbCommand() As DbCommand
            Return CreateCommand()
        End Function
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public NotInheritable Class OracleTransaction
        Inherits DbTransaction
        Private ReadOnly _c As OracleConnection
        Private _s As OracleSession
        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel

        Friend Sub New(c As OracleConnection, iso As IsolationLevel)
            _c = c : _s = c.Session : IsolationLevel = iso
        End Sub
        Public Shadows ReadOnly Property Connection As OracleConnection
            Get
                Return If(_s Is Nothing, Nothing, _c)
            End Get
        End Property
        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return Connection
            End Get
        End Property
        Public Overrides Sub Commit()
            Finish("COMMIT")
        End Sub
        Public Overrides Sub Rollback()
            Finish("ROLLBACK")
        End Sub
        Private Sub Finish(sql As String)
            If _s Is Nothing OrElse _c.Session IsNot _s Then Throw New InvalidOperationException("Transaction has already been completed")
            _s.TxnOpen = False : _s.Exec(sql) : _s = Nothing
        End Sub
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _s IsNot Nothing AndAlso _c.Session Is _s Then Rollback()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public NotInheritable Class OracleParameter
        Inherits DbParameter
        Friend T As OracleDbType?
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value As Object

        Public Sub New()
        End Sub
        Public Sub New(parameterName As String, oraType As OracleDbType, Optional size As Integer = 0)
            Me.ParameterName = parameterName : T = oraType : Me.Size = size
        End Sub

        ' The type given, else one that fits the value.
        Public Property OracleDbType As OracleDbType
            Get
                If T.HasValue Then Return T.Value
                If TypeOf Value Is DateTime Then Return OracleDbType.Date
                If TypeOf Value Is Types.OracleRefCursor Then Return OracleDbType.RefCursor
                ' With no type set, any value that is not a date, cursor, string, Boolean or null
                ' reports Int64 here, including Int32, Decimal and Double values; ODP.NET infers a
                ' matching type, such as Int32 for an Integer or Decimal for a Decimal.
                Return If(TypeOf Value Is String OrElse TypeOf Value Is Boolean OrElse Value Is Nothing OrElse TypeOf Value Is DBNull, OracleDbType.Varchar2, OracleDbType.Int64)
            End Get
            Set(value As OracleDbType)
                T = value
            End Set
        End Property
        Public Overrides Property DbType As DbType
            Get
                Dim t = OracleDbType
                ' All three integer types report DbType.Decimal in this stub, and Clob and Char
                ' report String; ODP.NET maps Int16, Int32 and Int64 to the DbType of the same
                ' size.
                Return If(t = OracleDbType.Date, DbType.DateTime, If(t = OracleDbType.RefCursor, DbType.Object, If(t >= OracleDbType.Int16 AndAlso t <= OracleDbType.Int64, DbType.Decimal, DbType.String)))
            End Get
            Set(value As DbType)
                ' Any DbType other than a date or string kind becomes Int64 here, so Int32,
                ' Decimal, Double or Boolean all bind as Int64; ODP.NET maps each of them to its
                ' own OracleDbType.
                T = If(value = DbType.Date OrElse value = DbType.DateTime, OracleDbType.Date, If(value = DbType.String OrElse value = DbType.AnsiString, OracleDbType.Varchar2, OracleDbType.Int64))
            End Set
        End Property
        Public Overrides Sub ResetDbType()
            T = Nothing
        End Sub

        ' The value as the engine sees it, converted to the parameter's type ('' is NULL).
        Friend Function InValue() As Object
            Dim v = Value
            If Direction = ParameterDirection.Output OrElse Direction = ParameterDirection.ReturnValue OrElse v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
            Select Case OracleDbType
                Case OracleDbType.Varchar2, OracleDbType.Char, OracleDbType.Clob
                    Dim s = If(TypeOf v Is IFormattable AndAlso Not TypeOf v Is DateTime, DirectCast(v, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture), OracleFunctions.Str(v))
                    Return If(s = "", DBNull.Value, CObj(s))
                Case OracleDbType.Int16, OracleDbType.Int32, OracleDbType.Int64
                    If TypeOf v Is String AndAlso CStr(v).Trim() = "" Then Return DBNull.Value
                    If TypeOf v Is Boolean Then Return If(CBool(v), 1D, 0D)
                    Try
                        Return Convert.ToDecimal(v, CultureInfo.InvariantCulture)
                    Catch ex As FormatException
                        Throw New OracleException(1722, "invalid number")
                    End Try
                Case OracleDbType.Date
                    ' An Oracle DATE has no fraction of a second.
                    Dim d = If(TypeOf v Is Types.OracleDate, DirectCast(v, Types.OracleDate).Value, OracleFunctions.Dt_(v))
                    Return d.AddTicks(-(d.Ticks Mod TimeSpan.TicksPerSecond))
            End Select
            Return v
        End Function

        ' Stores a value the engine produced into an output parameter.
        Friend Sub SetOut(v As Object)
            Dim t = OracleDbType
            Value = If(v Is Nothing OrElse TypeOf v Is DBNull, DBNull.Value, If(t = OracleDbType.RefCursor, v, If(t = OracleDbType.Date, CObj(OracleFunctions.Dt_(v)),
                       If(t >= OracleDbType.Int16 AndAlso t <= OracleDbType.Int64, CObj(OracleFunctions.Num(v)), OracleFunctions.Str(v)))))
        End Sub
    End Class

    Public NotInheritable Class OracleParameterCollection
        Inherits DbParameterCollection
        Private ReadOnly L As New List(Of OracleParameter)

        ' Index of a parameter by name: exact, else ignoring case and a leading ':'; -1 if none.
        Friend Function Find(name As String) As Integer
            Dim i = L.FindIndex(Function(p) p.ParameterName = name)
            Return If(i >= 0, i, L.FindIndex(Function(p) String.Equals(If(p.ParameterName, "").TrimStart(":"c), name.TrimStart(":"c), StringComparison.OrdinalIgnoreCase)))
        End Function
        Private Function Ix(name As String) As Integer
            Dim i = Find(name)
            If i < 0 Then Throw New IndexOutOfRangeException("Invalid parameter name: " & name)
            Return i
        End Function

        Default Public Shadows Property Item(index As Integer) As OracleParameter
            Get
                Return L(index)
            End Get
            Set(value As OracleParameter)
                L(index) = value
            End Set
        End Property
        Default Public Shadows Property Item(parameterName As String) As OracleParameter
            Get
                Return L(Ix(parameterName))
            End Get
            Set(value As OracleParameter)
                L(Ix(parameterName)) = value
            End Set
        End Property

        Public Overloads Function Add(param As OracleParameter) As OracleParameter
            L.Add(param) : Return param
        End Function
        Public Overloads Function Add(name As String, dbType As OracleDbType) As OracleParameter
            Return Add(New OracleParameter(name, dbType))
        End Function
        Public Overloads Function Add(name As String, dbType As OracleDbType, size As Integer) As OracleParameter
            Return Add(New OracleParameter(name, dbType, size))
        End Function
        Public Overloads Function Add(name As String, dbType As OracleDbType, size As Integer, srcColumn As String) As OracleParameter
            Return Add(New OracleParameter(name, dbType, size) With {.SourceColumn = srcColumn})
        End Function
        Public Overloads Function Add(name As String, dbType As OracleDbType, val As Object, dir As ParameterDirection) As OracleParameter
            Return Add(New OracleParameter(name, dbType) With {.Value = val, .Direction = dir})
        End Function
        Public Overloads Overrides Function Add(value As Object) As Integer
            L.Add(DirectCast(value, OracleParameter)) : Return L.Count - 1
        End Function

        Public Overrides Sub AddRange(values As Array)
            For Each v In values : Add(v) : Next
        End Sub
        Public Overrides Sub Clear()
            L.Clear()
        End Sub
        Public Overrides Function Contains(value As Object) As Boolean
            Return L.Contains(TryCast(value, OracleParameter))
        End Function
        Public Overrides Function Contains(value As String) As Boolean
            Return Find(value) >= 0
        End Function
        Public Overrides Sub CopyTo(array As Array, index As Integer)
            DirectCast(L, ICollection).CopyTo(array, index)
        End Sub
        Public Overrides ReadOnly Property Count As Integer
            Get
                Return L.Count
            End Get
        End Property
        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return L
            End Get
        End Property
        Public Overrides Function GetEnumerator() As IEnumerator
            Return L.GetEnumerator()
        End Function
        Protected Overrides Function GetParameter(index As Integer) As DbParameter
            Return L(index)
        End Function
        Protected Overrides Function GetParameter(parameterName As String) As DbParameter
            Return L(Ix(parameterName))
        End Function
        Public Overrides Function IndexOf(value As Object) As Integer
            Return L.IndexOf(TryCast(value, OracleParameter))
        End Function
        Public Overrides Function IndexOf(parameterName As String) As Integer
            Return Find(parameterName)
        End Function
        Public Overrides Sub Insert(index As Integer, value As Object)
            L.Insert(index, DirectCast(value, OracleParameter))
        End Sub
        Public Overrides Sub Remove(value As Object)
            L.Remove(TryCast(value, OracleParameter))
        End Sub
        Public Overrides Sub RemoveAt(index As Integer)
            L.RemoveAt(index)
        End Sub
        Public Overrides Sub RemoveAt(parameterName As String)
            L.RemoveAt(Ix(parameterName))
        End Sub
        Protected Overrides Sub SetParameter(index As Integer, value As DbParameter)
            L(index) = DirectCast(value, OracleParameter)
        End Sub
        Protected Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            L(Ix(parameterName)) = DirectCast(value, OracleParameter)
        End Sub
    End Class

    Public NotInheritable Class OracleCommand
        Inherits DbCommand
        Public Overrides Property CommandText As String = ""
        Public Overrides Property CommandTimeout As Integer
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource = UpdateRowSource.None
        Public Property BindByName As Boolean
        Public Shadows Property Connection As OracleConnection
        Public Shadows Property Transaction As OracleTransaction
        Public Shadows ReadOnly Property Parameters As New OracleParameterCollection

        Public Sub New()
        End Sub
        Public Sub New(commandText As String, Optional connection As OracleConnection = Nothing)
            Me.CommandText = commandText : Me.Connection = connection
        End Sub

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return Connection
            End Get
            Set(value As DbConnection)
                Connection = DirectCast(value, OracleConnection)
            End Set
        End Property
        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return Parameters
            End Get
        End Property
        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return Transaction
            End Get
            Set(value As DbTransaction)
                Transaction = DirectCast(value, OracleTransaction)
            End Set
        End Property

        ''' <summary>
        ''' Does nothing in this stub; ODP.NET tries to cancel a command that is running on the
        ''' connection.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub
        Public Overrides Sub Prepare()
        End Sub
        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OracleParameter()
        End Function

        Private Function Run() As ResultRows
            If Connection Is Nothing OrElse Connection.Session Is Nothing Then Throw New InvalidOperationException("Connection must be open for this operation")
            Return Connection.Session.Run(Me)
        End Function
        Public Overrides Function ExecuteNonQuery() As Integer
            Return Run().Affected
        End Function
        Public Overrides Function ExecuteScalar() As Object
            Dim r = Run()
            Return If(r.Rows.Count > 0 AndAlso r.Names.Count > 0, r.Rows(0)(0), Nothing)
        End Function
        Public Shadows Function ExecuteReader(Optional behavior As CommandBehavior = CommandBehavior.Default) As OracleDataReader
            Return New OracleDataReader(Run()) With {.CloseConn = If((behavior And CommandBehavior.CloseConnection) <> 0, Connection, Nothing)}
        End Function
        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return ExecuteReader(behavior)
        End Function
    End Class

    ' Reads a result that was read in full when the command ran.
    Public NotInheritable Class OracleDataReader
        Inherits DbDataReader
        Private ReadOnly R As ResultRows
        Private _i As Integer = -1, _closed As Boolean
        Friend CloseConn As OracleConnection
        Public Overrides ReadOnly Property Depth As Integer = 0

        Friend Sub New(rs As ResultRows)
            R = rs
        End Sub

        Private ReadOnly Property Row As Object()
            Get
                If _closed OrElse _i < 0 OrElse _i >= R.Rows.Count Then Throw New InvalidOperationException("Operation is not valid due to the current state of the object")
                Return R.Rows(_i)
            End Get
        End Property
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return R.Names.Count
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return R.Rows.Count > 0
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return _closed
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return R.Affected
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return Row(ordinal)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return Row(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Sub Close()
            _closed = True
            If CloseConn IsNot Nothing Then CloseConn.Close()
        End Sub
        Public Overrides Function Read() As Boolean
            If _closed Then Return False
            _i += 1 : Return _i < R.Rows.Count
        End Function
        Public Overrides Function NextResult() As Boolean
            Return False
        End Function
        Public Overrides Function GetName(ordinal As Integer) As String
            Return R.Names(ordinal)
        End Function
        Public Overrides Function GetOrdinal(name As String) As Integer
            Dim i = R.Names.IndexOf(name)
            If i < 0 Then i = R.Names.FindIndex(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Throw New IndexOutOfRangeException(name)
            Return i
        End Function
        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Return R.Types(ordinal)
        End Function
        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return If(R.Types(ordinal) Is GetType(Decimal), "Decimal", If(R.Types(ordinal) Is GetType(DateTime), "Date", "Varchar2"))
        End Function
        Public Overrides Function GetValue(ordinal As Integer) As Object
            Return Row(ordinal)
        End Function
        Public Overrides Function GetValues(values() As Object) As Integer
            Dim n = Math.Min(values.Length, FieldCount)
            Array.Copy(Row, values, n) : Return n
        End Function
        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return TypeOf Row(ordinal) Is DBNull
        End Function
        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return Convert.ToBoolean(Row(ordinal))
        End Function
        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return Convert.ToByte(Row(ordinal))
        End Function
        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            ' Always throws in this stub; ODP.NET copies bytes out of RAW and BLOB columns.
            Throw New NotSupportedException()
        End Function
        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return GetString(ordinal)(0)
        End Function
        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            ' Always throws in this stub; ODP.NET copies characters out of character and CLOB
            ' columns.
            Throw New NotSupportedException()
        End Function
        Public Overrides Function GetDateTime(ordinal As Integer) As DateTime
            Return OracleFunctions.Dt_(Row(ordinal))
        End Function
        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return OracleFunctions.Num(Row(ordinal))
        End Function
        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return OracleFunctions.Dbl(Row(ordinal))
        End Function
        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return CSng(OracleFunctions.Dbl(Row(ordinal)))
        End Function
        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return New Guid(GetString(ordinal))
        End Function
        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return CShort(OracleFunctions.Num(Row(ordinal)))
        End Function
        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return CInt(OracleFunctions.Num(Row(ordinal)))
        End Function
        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return CLng(OracleFunctions.Num(Row(ordinal)))
        End Function
        Public Overrides Function GetString(ordinal As Integer) As String
            Return OracleFunctions.Str(Row(ordinal))
        End Function
        Public Function GetOracleDate(ordinal As Integer) As Types.OracleDate
            Return If(IsDBNull(ordinal), Types.OracleDate.Null, New Types.OracleDate(GetDateTime(ordinal)))
        End Function
        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        ' ODP.NET's schema table column order (DataType is column 11).
        Public Overrides Function GetSchemaTable() As DataTable
            Dim t As New DataTable("SchemaTable")
            For Each c In "ColumnName:S ColumnOrdinal:I ColumnSize:I NumericPrecision:H NumericScale:H IsUnique:B IsKey:B IsRowID:B BaseColumnName:S BaseSchemaName:S BaseTableName:S DataType:T ProviderType:I AllowDBNull:B IsAliased:B IsByteSemantic:B IsExpression:B IsHidden:B IsReadOnly:B IsLong:B IsAutoIncrement:B IsRowVersion:B".Split(" "c)
                Dim p = c.Split(":"c)
                t.Columns.Add(p(0), If(p(1) = "S", GetType(String), If(p(1) = "I", GetType(Integer), If(p(1) = "H", GetType(Short), If(p(1) = "T", GetType(Type), GetType(Boolean))))))
            Next
            For i = 0 To FieldCount - 1
                Dim ty = R.Types(i), s = ty Is GetType(String), d = ty Is GetType(DateTime)
                t.Rows.Add(R.Names(i), i, If(s, 4000, If(d, 7, 22)), DBNull.Value, DBNull.Value, False, False, False, R.Names(i), DBNull.Value, DBNull.Value, ty,
                           If(s, OracleDbType.Varchar2, If(d, OracleDbType.Date, 107)), True, False, False, False, False, False, False, False, False)
            Next
            Return t
        End Function
    End Class

    Public NotInheritable Class OracleDataAdapter
        Inherits DbDataAdapter

        Public Sub New()
        End Sub
        Public Sub New(selectCommand As OracleCommand)
            Me.SelectCommand = selectCommand
        End Sub
        Public Sub New(selectCommandText As String, selectConnection As OracleConnection)
            Me.SelectCommand = New OracleCommand(selectCommandText, selectConnection)
        End Sub

        Public Shadows Property SelectCommand As OracleCommand
            Get
                Return DirectCast(MyBase.SelectCommand, OracleCommand)
            End Get
            Set(value As OracleCommand)
                MyBase.SelectCommand = value
            End Set
        End Property
        Public Shadows Property InsertCommand As OracleCommand
            Get
                Return DirectCast(MyBase.InsertCommand, OracleCommand)
            End Get
            Set(value As OracleCommand)
                MyBase.InsertCommand = value
            End Set
        End Property
        Public Shadows Property UpdateCommand As OracleCommand
            Get
                Return DirectCast(MyBase.UpdateCommand, OracleCommand)
            End Get
            Set(value As OracleCommand)
                MyBase.UpdateCommand = value
            End Set
        End Property
        Public Shadows Property DeleteCommand As OracleCommand
            Get
                Return DirectCast(MyBase.DeleteCommand, OracleCommand)
            End Get
            Set(value As OracleCommand)
                MyBase.DeleteCommand = value
            End Set
        End Property
    End Class

End Namespace

Namespace Oracle.ManagedDataAccess.Types

    Public Structure OracleDate
        Private ReadOnly _v As DateTime?
        Public Shared ReadOnly Null As New OracleDate()
        Public Sub New(dt As DateTime)
            _v = dt
        End Sub
        Public ReadOnly Property IsNull As Boolean
            Get
                Return Not _v.HasValue
            End Get
        End Property
        Public ReadOnly Property Value As DateTime
            Get
                ' On a null OracleDate this throws InvalidOperationException from Nullable.Value;
                ' ODP.NET throws OracleNullValueException.
                Return _v.Value
            End Get
        End Property
    End Structure

    ' A cursor opened by PL/SQL; its rows were fixed when it was opened.
    Public NotInheritable Class OracleRefCursor
        Implements IDisposable
        Friend ReadOnly R As Client.ResultRows
        Friend Sub New(rs As Client.ResultRows)
            R = rs
        End Sub
        Public Function GetDataReader() As Client.OracleDataReader
            Return New Client.OracleDataReader(R)
        End Function
        ''' <summary>
        ''' Empty in this stub; ODP.NET releases the cursor's resources here.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
