' Holds one favorite entry: the identifier of a stored item.
Namespace LibraryV2.LibraryFavorites
Public Class FavoriteDto
    Public Property ItemId As String

    Public Sub New(id As String)
        ItemId = id
    End Sub
End Class
End Namespace
