Namespace WebGadgets

    ''' <summary>
    ''' One link of a LinkSelector. Its value becomes LinkSelector.SelectedItem when it is clicked;
    ''' Text is what the link shows (the value, unless set).
    ''' In markup: &lt;prefix:LinkItem Value="A" /&gt; inside the LinkSelector's tag.
    ''' </summary>
    Public Class LinkItem

        Private _value As String = String.Empty
        Private _text As String
        Private _toolTip As String = String.Empty
        Private _enabled As Boolean = True

        ''' <summary>
        ''' Used by the page parser for items declared in markup, which then set Value.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal value As String)
            _value = value
        End Sub

        Public Property Value() As String
            Get
                Return _value
            End Get
            Set(ByVal Value As String)
                _value = Value
            End Set
        End Property

        Public Property Text() As String
            Get
                If _text Is Nothing Then Return _value
                Return _text
            End Get
            Set(ByVal Value As String)
                _text = Value
            End Set
        End Property

        Public Property ToolTip() As String
            Get
                Return _toolTip
            End Get
            Set(ByVal Value As String)
                _toolTip = Value
            End Set
        End Property

        ''' <summary>
        ''' A disabled item is shown as text, not as a link.
        ''' </summary>
        Public Property Enabled() As Boolean
            Get
                Return _enabled
            End Get
            Set(ByVal Value As Boolean)
                _enabled = Value
            End Set
        End Property

    End Class

End Namespace
