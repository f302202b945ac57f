' Marks one item, by id, as the default among its peers.
Namespace PowerPoint.Templates.Repositories
    Public Interface IWithDefaultItem
        Sub SetAsDefault(itemId As String)
    End Interface
End Namespace
