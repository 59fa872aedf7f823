Namespace WebControls
''' <summary>
''' SelectRowClick's arguments: PrimaryKeyValues holds the clicked row's primary key values,
''' joined by commas.
''' </summary>
Public Class RowClickEventArgs
    Inherits UpdateRecordEventArgs
End Class
End Namespace
