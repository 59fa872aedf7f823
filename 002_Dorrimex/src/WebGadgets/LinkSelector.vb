Namespace WebGadgets

    ''' <summary>
    ''' A row of links (LinkItems) that post back. Clicking one sets SelectedItem to its value and
    ''' raises Click. The selected item is shown in bold and not as a link; disabled items (or all
    ''' items, when the control is disabled) are shown as text. LinkItems and SelectedItem are kept
    ''' in the view state across postbacks. Items are added in code (LinkItems.Add) or declared
    ''' inside the control's tag as LinkItem elements.
    ''' </summary>
    <DefaultEvent("Click"), _
    DefaultProperty("LinkItems"), _
    ParseChildren(True, "LinkItems"), _
    PersistChildren(False), _
    ToolboxData("<{0}:LinkSelector runat=server></{0}:LinkSelector>")> _
    Public Class LinkSelector
        Inherits System.Web.UI.WebControls.WebControl
        Implements IPostBackEventHandler

        Private mLinkItems As New LinkItemCollection

        <Description("Raised when a link is clicked. SelectedItem holds the value of the clicked item.")> _
        Public Event Click As EventHandler

        <Description("The links, in the order shown"), _
        PersistenceMode(PersistenceMode.InnerDefaultProperty), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property LinkItems() As LinkItemCollection
            Get
                Return mLinkItems
            End Get
        End Property

        <Description("Value of the selected item (the one last clicked). Empty if none.")> _
        Public Property SelectedItem() As String
            Get
                If ViewState("SelectedItem") Is Nothing Then Return String.Empty
                Return CStr(ViewState("SelectedItem"))
            End Get
            Set(ByVal Value As String)
                ViewState("SelectedItem") = Value
            End Set
        End Property

        Protected Overridable Sub OnClick(ByVal e As EventArgs)

            RaiseEvent Click(Me, e)

        End Sub

        ''' <summary>
        ''' The argument is the clicked item's value (see RenderContents).
        ''' </summary>
        Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            SelectedItem = eventArgument
            OnClick(EventArgs.Empty)
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            Dim item As LinkItem
            Dim i As Integer
            For i = 0 To mLinkItems.Count - 1
                item = mLinkItems(i)
                If i > 0 Then writer.Write(" ")
                If item.ToolTip <> "" Then
                    writer.AddAttribute(HtmlTextWriterAttribute.Title, item.ToolTip)
                End If
                If item.Value = SelectedItem Then
                    writer.AddStyleAttribute(HtmlTextWriterStyle.FontWeight, "bold")
                    writer.RenderBeginTag(HtmlTextWriterTag.Span)
                ElseIf item.Enabled And Enabled Then
                    writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.ClientScript.GetPostBackClientHyperlink(Me, item.Value))
                    writer.RenderBeginTag(HtmlTextWriterTag.A)
                Else
                    writer.RenderBeginTag(HtmlTextWriterTag.Span)
                End If
                writer.WriteEncodedText(item.Text)
                writer.RenderEndTag()
            Next
        End Sub

        ''' <summary>
        ''' The items go into the view state as (value, text, tooltip, enabled) arrays beside the
        ''' base state.
        ''' </summary>
        Protected Overrides Function SaveViewState() As Object
            Dim arrItems(mLinkItems.Count - 1) As Object
            Dim i As Integer
            For i = 0 To mLinkItems.Count - 1
                arrItems(i) = New Object() {mLinkItems(i).Value, mLinkItems(i).Text, mLinkItems(i).ToolTip, mLinkItems(i).Enabled}
            Next
            Return New Pair(MyBase.SaveViewState(), arrItems)
        End Function

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            Dim state As Pair = CType(savedState, Pair)
            Dim arrItem() As Object
            Dim item As LinkItem
            MyBase.LoadViewState(state.First)
            mLinkItems.Clear()
            For Each arrItem In CType(state.Second, Object())
                item = New LinkItem(CStr(arrItem(0)))
                item.Text = CStr(arrItem(1))
                item.ToolTip = CStr(arrItem(2))
                item.Enabled = CBool(arrItem(3))
                mLinkItems.Add(item)
            Next
        End Sub

    End Class

End Namespace
