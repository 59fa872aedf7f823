Namespace System.Data.OleDb

    ''' <summary>
    ''' What the real SQL Server OLE DB provider would report for one result column: its OleDbType,
    ''' the .NET type of its values, whether it is a long (text or binary) column, and the sizes
    ''' shown in the schema table.
    ''' </summary>
    Friend NotInheritable Class ColumnType
        Public OleType As OleDbType
        Public NetType As Type
        Public IsLong As Boolean
        ' Nothing keeps the value MySqlConnector reports.
        Public ColumnSize As Object
        Public Precision As Object
        Public Scale As Object

        ''' <summary>
        ''' Turns a value read by MySqlConnector into NetType where the two differ (BIT(1) comes as
        ''' UInt64, signed TINYINT as SByte).
        ''' </summary>
        Public Function Convert(ByVal value As Object) As Object
            If value Is Nothing OrElse TypeOf value Is DBNull OrElse value.GetType() Is NetType Then Return value
            Try
                If NetType Is GetType(Boolean) Then Return System.Convert.ToUInt64(value) <> 0UL
                If NetType Is GetType(Byte) Then Return System.Convert.ToByte(value)
            Catch ex As OverflowException
                ' a negative TINYINT keeps its own type
            End Try
            Return value
        End Function
    End Class

    Friend NotInheritable Class TypeMap

        Private Sub New()
        End Sub

        Private Shared Function Make(ByVal oleType As OleDbType, ByVal netType As Type, ByVal size As Object, ByVal precision As Object, ByVal scale As Object, Optional ByVal isLong As Boolean = False) As ColumnType
            Dim c As New ColumnType()
            c.OleType = oleType
            c.NetType = netType
            c.ColumnSize = size
            c.Precision = precision
            c.Scale = scale
            c.IsLong = isLong
            Return c
        End Function

        ''' <summary>
        ''' Maps one row of MySqlConnector's schema table (ProviderType holds a MySqlDbType) to what
        ''' SQL Server's OLE DB provider gives for the SQL Server type the column stands for:
        ''' nvarchar, nchar, ntext, int, smallint, tinyint, bigint, bit, money, decimal, real, float,
        ''' datetime, image, varbinary.
        ''' </summary>
        Public Shared Function FromMySql(ByVal mysqlType As MySqlDbType, ByVal netType As Type, ByVal columnSize As Integer, ByVal precision As Integer, ByVal scale As Integer) As ColumnType
            Select Case mysqlType
                Case MySqlDbType.Bool
                    Return Make(OleDbType.Boolean, GetType(Boolean), 2, 255, 255)
                Case MySqlDbType.Bit
                    If columnSize <= 1 Then Return Make(OleDbType.Boolean, GetType(Boolean), 2, 255, 255)
                    Return Make(OleDbType.UnsignedBigInt, netType, 8, 20, 255)
                Case MySqlDbType.Byte, MySqlDbType.UByte
                    Return Make(OleDbType.UnsignedTinyInt, GetType(Byte), 1, 3, 255)
                Case MySqlDbType.Int16
                    Return Make(OleDbType.SmallInt, GetType(Short), 2, 5, 255)
                Case MySqlDbType.UInt16
                    Return Make(OleDbType.UnsignedSmallInt, netType, 2, 5, 255)
                Case MySqlDbType.Int24, MySqlDbType.Int32, MySqlDbType.Year
                    Return Make(OleDbType.Integer, netType, 4, 10, 255)
                Case MySqlDbType.UInt24, MySqlDbType.UInt32
                    Return Make(OleDbType.UnsignedInt, netType, 4, 10, 255)
                Case MySqlDbType.Int64
                    Return Make(OleDbType.BigInt, netType, 8, 19, 255)
                Case MySqlDbType.UInt64
                    Return Make(OleDbType.UnsignedBigInt, netType, 8, 20, 255)
                Case MySqlDbType.Float
                    Return Make(OleDbType.Single, netType, 4, 7, 255)
                Case MySqlDbType.Double
                    Return Make(OleDbType.Double, netType, 8, 15, 255)
                Case MySqlDbType.Decimal, MySqlDbType.NewDecimal
                    ' money is decimal(19,4) here and smallmoney decimal(10,4)
                    If scale = 4 AndAlso (precision = 19 OrElse precision = 10) Then
                        Return Make(OleDbType.Currency, GetType(Decimal), 8, precision, 255)
                    End If
                    Return Make(OleDbType.Numeric, GetType(Decimal), 19, precision, scale)
                Case MySqlDbType.Date, MySqlDbType.Newdate
                    Return Make(OleDbType.DBDate, netType, 6, 10, 255)
                Case MySqlDbType.DateTime, MySqlDbType.Timestamp
                    Return Make(OleDbType.DBTimeStamp, netType, 16, 23, 3)
                Case MySqlDbType.Time
                    Return Make(OleDbType.DBTime, netType, 6, 255, 255)
                Case MySqlDbType.Guid
                    Return Make(OleDbType.Guid, netType, 16, 255, 255)
                Case MySqlDbType.String
                    Return Make(OleDbType.WChar, netType, Nothing, 255, 255)
                Case MySqlDbType.VarChar, MySqlDbType.VarString, MySqlDbType.TinyText, MySqlDbType.Enum, MySqlDbType.Set, MySqlDbType.JSON
                    Return Make(OleDbType.VarWChar, netType, Nothing, 255, 255)
                Case MySqlDbType.Text, MySqlDbType.MediumText, MySqlDbType.LongText
                    Return Make(OleDbType.LongVarWChar, netType, 1073741823, 255, 255, True)
                Case MySqlDbType.Binary
                    Return Make(OleDbType.Binary, netType, Nothing, 255, 255)
                Case MySqlDbType.VarBinary, MySqlDbType.TinyBlob
                    Return Make(OleDbType.VarBinary, netType, Nothing, 255, 255)
                Case MySqlDbType.Blob, MySqlDbType.MediumBlob, MySqlDbType.LongBlob, MySqlDbType.Geometry
                    Return Make(OleDbType.LongVarBinary, netType, 2147483647, 255, 255, True)
            End Select
            Return FromNetType(netType)
        End Function

        Private Shared Function FromNetType(ByVal t As Type) As ColumnType
            If t Is Nothing Then Return Make(OleDbType.Variant, GetType(Object), 16, 255, 255)
            Select Case Type.GetTypeCode(t)
                Case TypeCode.Boolean : Return Make(OleDbType.Boolean, t, 2, 255, 255)
                Case TypeCode.SByte : Return Make(OleDbType.TinyInt, t, 1, 3, 255)
                Case TypeCode.Byte : Return Make(OleDbType.UnsignedTinyInt, t, 1, 3, 255)
                Case TypeCode.Int16 : Return Make(OleDbType.SmallInt, t, 2, 5, 255)
                Case TypeCode.UInt16 : Return Make(OleDbType.UnsignedSmallInt, t, 2, 5, 255)
                Case TypeCode.Int32 : Return Make(OleDbType.Integer, t, 4, 10, 255)
                Case TypeCode.UInt32 : Return Make(OleDbType.UnsignedInt, t, 4, 10, 255)
                Case TypeCode.Int64 : Return Make(OleDbType.BigInt, t, 8, 19, 255)
                Case TypeCode.UInt64 : Return Make(OleDbType.UnsignedBigInt, t, 8, 20, 255)
                Case TypeCode.Single : Return Make(OleDbType.Single, t, 4, 7, 255)
                Case TypeCode.Double : Return Make(OleDbType.Double, t, 8, 15, 255)
                Case TypeCode.Decimal : Return Make(OleDbType.Numeric, t, 19, Nothing, Nothing)
                Case TypeCode.DateTime : Return Make(OleDbType.DBTimeStamp, t, 16, 23, 3)
                Case TypeCode.String : Return Make(OleDbType.VarWChar, t, Nothing, 255, 255)
            End Select
            If t Is GetType(Byte()) Then Return Make(OleDbType.VarBinary, t, Nothing, 255, 255)
            If t Is GetType(Guid) Then Return Make(OleDbType.Guid, t, 16, 255, 255)
            If t Is GetType(TimeSpan) Then Return Make(OleDbType.DBTime, t, 6, 255, 255)
            Return Make(OleDbType.Variant, t, 16, 255, 255)
        End Function

        ''' <summary>
        ''' The name OleDbDataReader.GetDataTypeName gives for a type: the OLE DB DBTYPE_ name.
        ''' </summary>
        Public Shared Function DataTypeName(ByVal t As OleDbType) As String
            Select Case t
                Case OleDbType.Empty : Return "DBTYPE_EMPTY"
                Case OleDbType.SmallInt : Return "DBTYPE_I2"
                Case OleDbType.Integer : Return "DBTYPE_I4"
                Case OleDbType.Single : Return "DBTYPE_R4"
                Case OleDbType.Double : Return "DBTYPE_R8"
                Case OleDbType.Currency : Return "DBTYPE_CY"
                Case OleDbType.Date : Return "DBTYPE_DATE"
                Case OleDbType.Boolean : Return "DBTYPE_BOOL"
                Case OleDbType.Variant : Return "DBTYPE_VARIANT"
                Case OleDbType.Decimal : Return "DBTYPE_DECIMAL"
                Case OleDbType.TinyInt : Return "DBTYPE_I1"
                Case OleDbType.UnsignedTinyInt : Return "DBTYPE_UI1"
                Case OleDbType.UnsignedSmallInt : Return "DBTYPE_UI2"
                Case OleDbType.UnsignedInt : Return "DBTYPE_UI4"
                Case OleDbType.BigInt : Return "DBTYPE_I8"
                Case OleDbType.UnsignedBigInt : Return "DBTYPE_UI8"
                Case OleDbType.Guid : Return "DBTYPE_GUID"
                Case OleDbType.Binary : Return "DBTYPE_BINARY"
                Case OleDbType.Char : Return "DBTYPE_CHAR"
                Case OleDbType.WChar : Return "DBTYPE_WCHAR"
                Case OleDbType.Numeric : Return "DBTYPE_NUMERIC"
                Case OleDbType.DBDate : Return "DBTYPE_DBDATE"
                Case OleDbType.DBTime : Return "DBTYPE_DBTIME"
                Case OleDbType.DBTimeStamp : Return "DBTYPE_DBTIMESTAMP"
                Case OleDbType.VarNumeric : Return "DBTYPE_VARNUMERIC"
                Case OleDbType.VarChar : Return "DBTYPE_VARCHAR"
                Case OleDbType.LongVarChar : Return "DBTYPE_LONGVARCHAR"
                Case OleDbType.VarWChar : Return "DBTYPE_WVARCHAR"
                Case OleDbType.LongVarWChar : Return "DBTYPE_WLONGVARCHAR"
                Case OleDbType.VarBinary : Return "DBTYPE_VARBINARY"
                Case OleDbType.LongVarBinary : Return "DBTYPE_LONGVARBINARY"
            End Select
            ' OleDbType members with no case above fall back to "DBTYPE_VARIANT" in this stub, for
            ' example BSTR, Filetime, Error, IDispatch, IUnknown and PropVariant. The real
            ' provider instead names each after its own type: DBTYPE_BSTR, DBTYPE_FILETIME,
            ' DBTYPE_ERROR, DBTYPE_IDISPATCH, DBTYPE_IUNKNOWN and DBTYPE_PROPVARIANT.
            Return "DBTYPE_VARIANT"
        End Function

        ''' <summary>
        ''' Turns a parameter value into the .NET type of its declared OleDbType, as the real provider
        ''' does before binding (strings such as "12" or "1/15/2005" are converted with the current
        ''' culture), so MariaDB receives a number or a date rather than text it would read its own way.
        ''' </summary>
        Public Shared Function CoerceParameterValue(ByVal value As Object, ByVal t As OleDbType) As Object
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return DBNull.Value
            Dim culture As CultureInfo = CultureInfo.CurrentCulture
            Select Case t
                Case OleDbType.Boolean : Return System.Convert.ToBoolean(value, culture)
                Case OleDbType.TinyInt : Return System.Convert.ToSByte(value, culture)
                Case OleDbType.UnsignedTinyInt : Return System.Convert.ToByte(value, culture)
                Case OleDbType.SmallInt : Return System.Convert.ToInt16(value, culture)
                Case OleDbType.UnsignedSmallInt : Return System.Convert.ToUInt16(value, culture)
                Case OleDbType.Integer : Return System.Convert.ToInt32(value, culture)
                Case OleDbType.UnsignedInt : Return System.Convert.ToUInt32(value, culture)
                Case OleDbType.BigInt : Return System.Convert.ToInt64(value, culture)
                Case OleDbType.UnsignedBigInt : Return System.Convert.ToUInt64(value, culture)
                Case OleDbType.Single : Return System.Convert.ToSingle(value, culture)
                Case OleDbType.Double : Return System.Convert.ToDouble(value, culture)
                Case OleDbType.Currency, OleDbType.Decimal, OleDbType.Numeric, OleDbType.VarNumeric
                    Return System.Convert.ToDecimal(value, culture)
                Case OleDbType.Date, OleDbType.DBDate, OleDbType.DBTimeStamp
                    Return System.Convert.ToDateTime(value, culture)
                Case OleDbType.DBTime
                    If TypeOf value Is String Then Return TimeSpan.Parse(CStr(value), culture)
                    If TypeOf value Is DateTime Then Return DirectCast(value, DateTime).TimeOfDay
                    Return value
                Case OleDbType.Guid
                    If TypeOf value Is String Then Return New Guid(CStr(value))
                    Return value
                Case OleDbType.Char, OleDbType.WChar, OleDbType.VarChar, OleDbType.VarWChar, OleDbType.LongVarChar, OleDbType.LongVarWChar
                    Return System.Convert.ToString(value, culture)
            End Select
            Return value
        End Function

        ''' <summary>
        ''' The OleDbType the real provider infers from a parameter value whose type was not set.
        ''' </summary>
        Public Shared Function FromValue(ByVal value As Object) As OleDbType
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return OleDbType.Empty
            Select Case Type.GetTypeCode(value.GetType())
                Case TypeCode.Boolean : Return OleDbType.Boolean
                Case TypeCode.SByte : Return OleDbType.TinyInt
                Case TypeCode.Byte : Return OleDbType.UnsignedTinyInt
                Case TypeCode.Int16 : Return OleDbType.SmallInt
                Case TypeCode.UInt16 : Return OleDbType.UnsignedSmallInt
                Case TypeCode.Int32 : Return OleDbType.Integer
                Case TypeCode.UInt32 : Return OleDbType.UnsignedInt
                Case TypeCode.Int64 : Return OleDbType.BigInt
                Case TypeCode.UInt64 : Return OleDbType.UnsignedBigInt
                Case TypeCode.Single : Return OleDbType.Single
                Case TypeCode.Double : Return OleDbType.Double
                Case TypeCode.Decimal : Return OleDbType.Decimal
                Case TypeCode.DateTime : Return OleDbType.DBTimeStamp
                Case TypeCode.String, TypeCode.Char : Return OleDbType.VarWChar
            End Select
            If TypeOf value Is Byte() Then Return OleDbType.VarBinary
            If TypeOf value Is Guid Then Return OleDbType.Guid
            If TypeOf value Is TimeSpan Then Return OleDbType.DBTime
            Return OleDbType.Variant
        End Function

    End Class

End Namespace
