Namespace WebControls

    ''' <summary>
    ''' One column of the grid or of the form view: how it is captioned, shown, sorted and formatted.
    ''' Column 0 of a DataColumnCollection is the "#" record number column.
    ''' </summary>
    Public Class DataColumn

        ''' <summary>
        ''' String fields start as String.Empty, not Nothing, so their properties read back as ""
        ''' until a caller sets them.
        ''' </summary>
        Private _caption As String = String.Empty
        ''' <summary>
        ''' DataColumnCollection looks columns up by this name ignoring case, so "Price" and "PRICE"
        ''' reach the same column.
        ''' </summary>
        Private _columnName As String = String.Empty
        ''' <summary>
        ''' This has no default value. The DataRow versions of GetStdDbFieldString and
        ''' GetStdDbFieldStringRaw compare DataType.ToString() with "System.DateTime",
        ''' "System.TimeSpan" and "System.Byte[]" to choose how a cell is shown, so it needs a value
        ''' before a column is rendered from a DataRow.
        ''' </summary>
        Private _dataType As Type
        Private _width As String = String.Empty
        ''' <summary>
        ''' Columns start visible, and DataColumnCollection.NumberOfVisibleColumns counts only those
        ''' still True.
        ''' </summary>
        Private _visible As Boolean = True
        Private _wrap As Boolean = True
        Private _isSortable As Boolean = True
        Private _freeFormatCell As String = String.Empty
        Private _formatCellFunction As String = String.Empty
        Private _cellHtmlAttributes As String = String.Empty
        Private _gridHeadHtmlAttributes As String = String.Empty
        ''' <summary>
        ''' The DataRow formatters test this before DataType, so a long-text column takes the
        ''' memo-limit branch whatever its type.
        ''' </summary>
        Private _isLongText As Boolean = False
        ''' <summary>
        ''' A blob column renders as "&amp;nbsp;" in GetStdDbFieldString and as "" in the raw
        ''' version, even when the row holds a value. This holds only when the column is neither
        ''' long text nor of a date or time type, since those branches are tested first.
        ''' </summary>
        Private _isBlob As Boolean = False
        Private _sortExpression As String = String.Empty

        Public Property Caption() As String
            Get
                Return _caption
            End Get
            Set(ByVal Value As String)
                ' DataColumnCollection.Add(String) sets this to the column name, so a column added
                ' by name is captioned with that name until it is changed.
                _caption = Value
            End Set
        End Property

        Public Property ColumnName() As String
            Get
                Return _columnName
            End Get
            Set(ByVal Value As String)
                _columnName = Value
            End Set
        End Property

        Public Property DataType() As Type
            Get
                Return _dataType
            End Get
            Set(ByVal Value As Type)
                _dataType = Value
            End Set
        End Property

        Public Property Width() As String
            Get
                Return _width
            End Get
            Set(ByVal Value As String)
                _width = Value
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal Value As Boolean)
                _visible = Value
            End Set
        End Property

        Public Property Wrap() As Boolean
            Get
                Return _wrap
            End Get
            Set(ByVal Value As Boolean)
                _wrap = Value
            End Set
        End Property

        Public Property IsSortable() As Boolean
            Get
                Return _isSortable
            End Get
            Set(ByVal Value As Boolean)
                _isSortable = Value
            End Set
        End Property

        ''' <summary>
        ''' Free-form text shown in the cell, with #field# placeholders replaced by the row's values.
        ''' </summary>
        Public Property FreeFormatCell() As String
            Get
                Return _freeFormatCell
            End Get
            Set(ByVal Value As String)
                _freeFormatCell = Value
            End Set
        End Property

        Public Property FormatCellFunction() As String
            Get
                Return _formatCellFunction
            End Get
            Set(ByVal Value As String)
                _formatCellFunction = Value
            End Set
        End Property

        Public Property CellHtmlAttributes() As String
            Get
                Return _cellHtmlAttributes
            End Get
            Set(ByVal Value As String)
                _cellHtmlAttributes = Value
            End Set
        End Property

        Public Property GridHeadHtmlAttributes() As String
            Get
                Return _gridHeadHtmlAttributes
            End Get
            Set(ByVal Value As String)
                _gridHeadHtmlAttributes = Value
            End Set
        End Property

        ''' <summary>
        ''' This is Friend, like IsBlob, so only code in this assembly can mark a column this way;
        ''' callers outside it see just the public properties.
        ''' </summary>
        Friend Property IsLongText() As Boolean
            Get
                Return _isLongText
            End Get
            Set(ByVal Value As Boolean)
                _isLongText = Value
            End Set
        End Property

        Friend Property IsBlob() As Boolean
            Get
                Return _isBlob
            End Get
            Set(ByVal Value As Boolean)
                _isBlob = Value
            End Set
        End Property

        ''' <summary>
        ''' The field (or expression) to order by when this column's header is clicked; empty sorts by the column itself.
        ''' </summary>
        Public Property SortExpression() As String
            Get
                Return _sortExpression
            End Get
            Set(ByVal Value As String)
                _sortExpression = Value
            End Set
        End Property

    End Class

End Namespace
