Imports Dorrimex.WebControls
Imports Dorrimex.WebGadgets
Imports System.Web.UI.WebControls

'-------------------------------------------------------------------------------
' This user control creates the visual interface for the PagerLinkSelector.
'-------------------------------------------------------------------------------
Namespace SydeNixVBSample
Public Class PagerLinkSelector
    Inherits System.Web.UI.UserControl

    Protected WithEvents LinkSelector1 As LinkSelector

#Region "Class Level Variables"

    'Variables that must be set by the caller.
    Public RecordCount As Integer = 0  'How many total records are there. (Not used right now, useful in the future.)
    Public NumberOfPages As Integer = 0  'The total number of pages of records.
    Public PageLinksPerSection As Integer = 5  'The number of page links to allow per section of the pager.  Defaults to 5

    'Pointer to the ElrenexDataGrid on this page for easy referecing from any method. 
    Public ConnectedGrid As ElrenexDataGrid

    'Strings for the different language settings.
    Private previousPageText As String = "«"
    Private previousPageToolTip As String = "Previous Page"
    Private nextPageText As String = "»"
    Private nextPageToolTip As String = "Next Page"

    Private firstPageText As String = "First"
    Private firstPageToolTip As String = "First Page"
    Private lastPageText As String = "Last"
    Private lastPageToolTip As String = "Last Page"

    Private fromPageLink As Integer
    Private toPageLink As Integer

#End Region

#Region "General Functions"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    '-------------------------------------------------------------------------------
    ' This method is called to fill the Pager control 
    '-------------------------------------------------------------------------------
    Public Sub FillPager()

        InitializePager()
        SetPagerItems()
        LinkSelector1.SelectedItem = (ConnectedGrid.CurrentPageIndex + 1).ToString

    End Sub

    '-------------------------------------------------------------------------------
    ' This method is called to initialize paging variables
    '-------------------------------------------------------------------------------
    Private Sub InitializePager()
        'Find the first page of links for the current section of links, and then calculte the last.
        fromPageLink = ((ConnectedGrid.CurrentPageIndex \ PageLinksPerSection) * PageLinksPerSection) + 1
        toPageLink = fromPageLink + PageLinksPerSection - 1

        If toPageLink > NumberOfPages Then toPageLink = NumberOfPages

        LinkSelector1.Enabled = (ConnectedGrid.CurrentMode <> "formedit")

    End Sub

    '-------------------------------------------------------------------------------
    'Creates the LinkSelector Items for populating the LinkSelector control.
    'Delete any existing items and re-add available items.
    '-------------------------------------------------------------------------------
    Private Sub SetPagerItems()
        LinkSelector1.LinkItems.Clear()

        If NumberOfPages > 1 Then

            'create first page item and add
            Dim firstPageLinkItem As New LinkItem(firstPageText)
            firstPageLinkItem.ToolTip = firstPageToolTip
            LinkSelector1.LinkItems.Add(firstPageLinkItem)


            'Create the Previous link
            Dim previousLinkItem As New LinkItem(previousPageText)
            previousLinkItem.ToolTip = previousPageToolTip
            previousLinkItem.Enabled = (ConnectedGrid.CurrentPageIndex > 0)
            LinkSelector1.LinkItems.Add(previousLinkItem)

            'Create the Page numbers links
            Dim ii As Integer
            For ii = fromPageLink To toPageLink
                LinkSelector1.LinkItems.Add(New LinkItem(ii.ToString()))
            Next

            'Create the Next link
            Dim nextLinkItem As New LinkItem(nextPageText)
            nextLinkItem.ToolTip = nextPageToolTip
            nextLinkItem.Enabled = (ConnectedGrid.CurrentPageIndex < NumberOfPages - 1)
            LinkSelector1.LinkItems.Add(nextLinkItem)

            'create last page item and add
            Dim lastPageLinkItem As New LinkItem(lastPageText)
            lastPageLinkItem.ToolTip = lastPageToolTip
            LinkSelector1.LinkItems.Add(lastPageLinkItem)

        End If
    End Sub

    Private Sub LinkSelector1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkSelector1.Click
        If LinkSelector1.SelectedItem = firstPageText Then
            ConnectedGrid.CurrentPageIndex = 0
        Else
            If LinkSelector1.SelectedItem = previousPageText Then
                ConnectedGrid.CurrentPageIndex = ConnectedGrid.CurrentPageIndex - 1
            Else
                If LinkSelector1.SelectedItem = nextPageText Then
                    ConnectedGrid.CurrentPageIndex = ConnectedGrid.CurrentPageIndex + 1
                Else
                    If LinkSelector1.SelectedItem = lastPageText Then
                        ConnectedGrid.CurrentPageIndex = NumberOfPages - 1
                    Else
                        ConnectedGrid.CurrentPageIndex = (Int32.Parse(LinkSelector1.SelectedItem) - 1)
                    End If
                End If
            End If
        End If
    End Sub

End Class
End Namespace
