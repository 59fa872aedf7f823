Namespace WebControls

    ''' <summary>
    ''' Holds the edit settings for one column: caption, default and update values, size, state
    ''' flags and an optional rich text editor. The properties store values as given, without any
    ''' checks.
    ''' </summary>
    Public Class EditFieldItem

        Private _columnName As String
        Private _caption As String = String.Empty
        ''' <summary>
        ''' These are untyped, so any value type can be stored and none is converted.
        ''' </summary>
        Private _defaultValue As Object
        Private _updateValue As Object
        Private _isBlob As Boolean = False
        Private _isLongText As Boolean = False
        Private _htmlAfter As String
        ''' <summary>
        ''' Columns and Rows start at -1, not 0, until they are assigned.
        ''' </summary>
        Private _columns As Integer = -1
        Private _rows As Integer = -1
        Private _wrap As Boolean
        Private _readOnly As Boolean
        ''' <summary>
        ''' Stays UseDefault until the Disabled setter runs. While it does, Disabled follows
        ''' IsReadOnly.
        ''' </summary>
        Private _disabled As TriState = TriState.UseDefault
        Private _updateable As Boolean = True
        Private _isHardCoded As Boolean = False
        Private _required As Boolean
        Private _visible As Boolean = True
        Private _htmlEditor As HtmlEditor

        Public Property ColumnName() As String
            Get
                Return _columnName
            End Get
            Set(ByVal Value As String)
                _columnName = Value
            End Set
        End Property

        ''' <summary>
        ''' To hold the text for header element in HTML table or field heading, if more than one such fields should be place on the page.
        ''' </summary>
        Public Property Caption() As String
            Get
                Return _caption
            End Get
            Set(ByVal Value As String)
                _caption = Value
            End Set
        End Property

        ''' <summary>
        ''' IsBlob and IsLongText can be set only from inside this assembly.
        ''' </summary>
        Friend Property IsBlob() As Boolean
            Get
                Return _isBlob
            End Get
            Set(ByVal Value As Boolean)
                _isBlob = Value
            End Set
        End Property

        Friend Property IsLongText() As Boolean
            Get
                Return _isLongText
            End Get
            Set(ByVal Value As Boolean)
                _isLongText = Value
            End Set
        End Property

        Public Property DefaultValue() As Object
            Get
                Return _defaultValue
            End Get
            Set(ByVal Value As Object)
                _defaultValue = Value
            End Set
        End Property

        Public Property UpdateValue() As Object
            Get
                Return _updateValue
            End Get
            Set(ByVal Value As Object)
                _updateValue = Value
            End Set
        End Property

        Public Property HtmlAfter() As String
            Get
                Return _htmlAfter
            End Get
            Set(ByVal Value As String)
                _htmlAfter = Value
            End Set
        End Property

        Public Property Columns() As Integer
            Get
                Return _columns
            End Get
            Set(ByVal Value As Integer)
                _columns = Value
            End Set
        End Property

        Public Property Rows() As Integer
            Get
                Return _rows
            End Get
            Set(ByVal Value As Integer)
                _rows = Value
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

        ''' <summary>
        ''' Setting this also overwrites IsUpdateable with the opposite value, so the order of
        ''' assignment matters. IsUpdateable = True followed by IsReadOnly = True gives not
        ''' updateable. IsReadOnly = True followed by IsUpdateable = True leaves the item both
        ''' read-only and updateable.
        ''' </summary>
        Public Property IsReadOnly() As Boolean
            Get
                Return _readOnly
            End Get
            Set(ByVal Value As Boolean)
                _readOnly = Value
                _updateable = Not Value
            End Set
        End Property

        ''' <summary>
        ''' An explicitly set value wins. Otherwise the result mirrors IsReadOnly. Once the setter
        ''' has run, this property offers no way back to the default.
        ''' </summary>
        Public Property Disabled() As Boolean
            Get
                Select Case _disabled
                    Case TriState.False
                        Return False
                    Case TriState.True
                        Return True
                    Case Else
                        Return _readOnly
                End Select
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    _disabled = TriState.True
                Else : _disabled = TriState.False
                End If
            End Set
        End Property

        ''' <summary>
        ''' Defaults to True, and it can also be set on its own, apart from IsReadOnly.
        ''' </summary>
        Public Property IsUpdateable() As Boolean
            Get
                Return _updateable
            End Get
            Set(ByVal Value As Boolean)
                _updateable = Value
            End Set
        End Property

        Public Property IsHardCoded() As Boolean
            Get
                Return _isHardCoded
            End Get
            Set(ByVal Value As Boolean)
                _isHardCoded = Value
            End Set
        End Property

        Public Property Required() As Boolean
            Get
                Return _required
            End Get
            Set(ByVal Value As Boolean)
                _required = Value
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


        ''' <summary>
        ''' Stays Nothing until EnableRichTextEditor is called.
        ''' </summary>
        Public ReadOnly Property RichTextEditor() As HtmlEditor
            Get
                Return _htmlEditor
            End Get
        End Property


        ''' <summary>
        ''' Creates the editor on first use. Later calls return the same instance, so settings made
        ''' on it are kept.
        ''' </summary>
        Public Function EnableRichTextEditor() As HtmlEditor
            If (_htmlEditor Is Nothing) Then
                _htmlEditor = New HtmlEditor
            End If

            Return _htmlEditor
        End Function

    End Class

End Namespace
