Namespace WebGadgets

    ''' <summary>
    ''' Typed list of LinkItems. LinkSelector renders items, saves them and restores them by index
    ''' through this indexer and Add.
    ''' </summary>
    Public Class LinkItemCollection

        Inherits CollectionBase

        Default Public ReadOnly Property Item(ByVal Index As Integer) As LinkItem
            Get
                Return (CType(List(Index), LinkItem))
            End Get
        End Property

        Public Sub Add(ByVal Item As LinkItem)

            List.Add(Item)

        End Sub

    End Class ' LinkItemCollection

End Namespace
