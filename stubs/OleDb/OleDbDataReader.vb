Namespace System.Data.OleDb

    ''' <summary>
    ''' Reads MySqlConnector's result and shows it as SQL Server's OLE DB provider would: the schema
    ''' table's ProviderType holds OleDbType values, GetDataTypeName gives DBTYPE_ names, and values
    ''' come in the .NET type the schema table reports.
    ''' </summary>
    Public NotInheritable Class OleDbDataReader
        Inherits DbDataReader

        Private ReadOnly _inner As MySqlDataReader
        Private ReadOnly _command As MySqlCommand
        Private ReadOnly _connection As OleDbConnection
        Private ReadOnly _behavior As CommandBehavior
        Private _columns As ColumnType()
        Private _rowsRead As Integer

        Friend Sub New(ByVal inner As MySqlDataReader, ByVal command As MySqlCommand, ByVal connection As OleDbConnection, ByVal behavior As CommandBehavior)
            _inner = inner
            _command = command
            _connection = connection
            _behavior = behavior
        End Sub

        ''' <summary>The mapped type of each column of the current result, worked out once.</summary>
        Private Function Columns() As ColumnType()
            If _columns Is Nothing Then
                Dim count As Integer = _inner.FieldCount
                Dim cols(count - 1) As ColumnType
                Dim schema As DataTable = If(count > 0, _inner.GetSchemaTable(), Nothing)
                For i As Integer = 0 To count - 1
                    Dim row As DataRow = schema.Rows(i)
                    cols(i) = TypeMap.FromMySql(CType(CInt(row("ProviderType")), MySqlDbType), _inner.GetFieldType(i),
                        IntOf(row("ColumnSize")), IntOf(row("NumericPrecision")), IntOf(row("NumericScale")))
                Next
                _columns = cols
            End If
            Return _columns
        End Function

        Private Shared Function IntOf(ByVal value As Object) As Integer
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return 0
            Return Convert.ToInt32(value, CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            Dim source As DataTable = _inner.GetSchemaTable()
            If source Is Nothing Then Return Nothing
            Dim table As DataTable = source.Copy()
            Dim cols As ColumnType() = Columns()
            For i As Integer = 0 To table.Rows.Count - 1
                Dim row As DataRow = table.Rows(i)
                Dim c As ColumnType = cols(i)
                row("ProviderType") = CInt(c.OleType)
                row("DataType") = c.NetType
                row("IsLong") = c.IsLong
                If c.ColumnSize IsNot Nothing Then row("ColumnSize") = c.ColumnSize
                If c.Precision IsNot Nothing Then row("NumericPrecision") = c.Precision
                If c.Scale IsNot Nothing Then row("NumericScale") = c.Scale
            Next
            table.AcceptChanges()
            Return table
        End Function

        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            Return TypeMap.DataTypeName(Columns()(ordinal).OleType)
        End Function

        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Return Columns()(ordinal).NetType
        End Function

        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            Return Columns()(ordinal).Convert(_inner.GetValue(ordinal))
        End Function

        Public Overrides Function GetValues(ByVal values() As Object) As Integer
            Dim n As Integer = Math.Min(values.Length, FieldCount)
            For i As Integer = 0 To n - 1
                values(i) = GetValue(i)
            Next
            Return n
        End Function

        Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function Read() As Boolean
            If (_behavior And CommandBehavior.SingleRow) <> 0 AndAlso _rowsRead >= 1 Then Return False
            If _inner.Read() Then
                _rowsRead += 1
                Return True
            End If
            Return False
        End Function

        Public Overrides Function NextResult() As Boolean
            _columns = Nothing
            _rowsRead = 0
            Return _inner.NextResult()
        End Function

        Public Overrides Sub Close()
            If Not _inner.IsClosed Then _inner.Close()
            _command.Dispose()
            If (_behavior And CommandBehavior.CloseConnection) <> 0 AndAlso _connection IsNot Nothing Then _connection.Close()
        End Sub

        Public Overrides ReadOnly Property IsClosed() As Boolean
            Get
                Return _inner.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount() As Integer
            Get
                Return _inner.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows() As Boolean
            Get
                Return _inner.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected() As Integer
            Get
                Return _inner.RecordsAffected
            End Get
        End Property

        ''' <summary>
        ''' Depth is fixed at 0 in this stub, whereas the real OleDbDataReader reports how deeply a
        ''' chaptered (nested) rowset is nested.
        ''' </summary>
        Public Overrides ReadOnly Property Depth() As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return _inner.GetName(ordinal)
        End Function

        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Return _inner.GetOrdinal(name)
        End Function

        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return _inner.IsDBNull(ordinal)
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        ' Typed getters: the value must already be of the type asked for, as with the real provider.
        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return DirectCast(GetValue(ordinal), Boolean)
        End Function

        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return DirectCast(GetValue(ordinal), Byte)
        End Function

        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return DirectCast(GetValue(ordinal), Char)
        End Function

        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As DateTime
            Return DirectCast(GetValue(ordinal), DateTime)
        End Function

        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return DirectCast(GetValue(ordinal), Decimal)
        End Function

        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return DirectCast(GetValue(ordinal), Double)
        End Function

        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return DirectCast(GetValue(ordinal), Single)
        End Function

        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Return DirectCast(GetValue(ordinal), Guid)
        End Function

        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return DirectCast(GetValue(ordinal), Short)
        End Function

        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return DirectCast(GetValue(ordinal), Integer)
        End Function

        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return DirectCast(GetValue(ordinal), Long)
        End Function

        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return DirectCast(GetValue(ordinal), String)
        End Function

        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return _inner.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return _inner.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

    End Class

End Namespace
