Namespace System.Data.OleDb

    ''' <summary>
    ''' A command parameter. OLE DB binds parameters by position, so the name only serves to find
    ''' the parameter in its collection; when the type is set, the value is converted to it before
    ''' it goes to MariaDB.
    ''' </summary>
    Public NotInheritable Class OleDbParameter
        Inherits DbParameter

        Private _name As String = String.Empty
        Private _oleDbType As OleDbType
        Private _typeSet As Boolean
        Private _dbType As DbType = DbType.Object
        Private _value As Object
        Private _size As Integer
        Private _direction As ParameterDirection = ParameterDirection.Input
        Private _isNullable As Boolean
        Private _sourceColumn As String = String.Empty
        Private _sourceColumnNullMapping As Boolean
        Private _sourceVersion As DataRowVersion = DataRowVersion.Current

        ''' <summary>
        ''' This parameterless constructor is Friend in this stub, whereas the real OleDbParameter
        ''' has a public one.
        ''' </summary>
        Friend Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal dataType As OleDbType)
            _name = If(name, String.Empty)
            OleDbType = dataType
        End Sub

        Public Sub New(ByVal name As String, ByVal dataType As OleDbType, ByVal size As Integer)
            Me.New(name, dataType)
            _size = size
        End Sub

        Public Sub New(ByVal name As String, ByVal value As Object)
            _name = If(name, String.Empty)
            _value = value
        End Sub

        Public Property OleDbType() As OleDbType
            Get
                If _typeSet Then Return _oleDbType
                Return TypeMap.FromValue(_value)
            End Get
            Set(ByVal value As OleDbType)
                _oleDbType = value
                _typeSet = True
            End Set
        End Property

        ''' <summary>The value as it is sent: converted to the declared OleDbType, if one was set.</summary>
        Friend Function BoundValue() As Object
            If _typeSet Then Return TypeMap.CoerceParameterValue(_value, _oleDbType)
            If _value Is Nothing Then Return DBNull.Value
            Return _value
        End Function

        Public Overrides Property DbType() As DbType
            Get
                Return _dbType
            End Get
            Set(ByVal value As DbType)
                ' DbType is stored apart from OleDbType here, so setting one leaves the other
                ' unchanged, whereas the real OleDbParameter keeps the two in step.
                _dbType = value
            End Set
        End Property

        Public Overrides Sub ResetDbType()
            _dbType = DbType.Object
            _typeSet = False
        End Sub

        Public Overrides Property ParameterName() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = If(value, String.Empty)
            End Set
        End Property

        Public Overrides Property Value() As Object
            Get
                Return _value
            End Get
            Set(ByVal value As Object)
                _value = value
            End Set
        End Property

        Public Overrides Property Size() As Integer
            Get
                Return _size
            End Get
            Set(ByVal value As Integer)
                ' Any size is accepted here, whereas the real OleDbParameter throws
                ' ArgumentException for a size below -1.
                _size = value
            End Set
        End Property

        Public Overrides Property Direction() As ParameterDirection
            Get
                Return _direction
            End Get
            Set(ByVal value As ParameterDirection)
                ' Any value is accepted here, whereas the real OleDbParameter throws
                ' ArgumentException for a value that is not a defined ParameterDirection.
                _direction = value
            End Set
        End Property

        Public Overrides Property IsNullable() As Boolean
            Get
                Return _isNullable
            End Get
            Set(ByVal value As Boolean)
                _isNullable = value
            End Set
        End Property

        Public Overrides Property SourceColumn() As String
            Get
                Return _sourceColumn
            End Get
            Set(ByVal value As String)
                _sourceColumn = If(value, String.Empty)
            End Set
        End Property

        Public Overrides Property SourceColumnNullMapping() As Boolean
            Get
                Return _sourceColumnNullMapping
            End Get
            Set(ByVal value As Boolean)
                _sourceColumnNullMapping = value
            End Set
        End Property

        Public Overrides Property SourceVersion() As DataRowVersion
            Get
                Return _sourceVersion
            End Get
            Set(ByVal value As DataRowVersion)
                _sourceVersion = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return _name
        End Function

    End Class

End Namespace
