Imports Lucene.Net.Documents
Imports LorviLin.Engine.LibraryV2.LibraryFavorites
Imports LorviLin.Engine.LibraryV2.Search
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels
Imports Xunit

Namespace Library
    Public Class LibraryJobsTests
        Private Class Item
            Implements ISortableItem
            Public Property Name As String Implements ISortableItem.Name
        End Class

        Private Shared Function Hits(configuration As Configuration, query As String) As String()
            Dim searcher = configuration.GetIndexSearcher()
            Using searcher.IndexReader
                Dim found = searcher.Search(configuration.GetQueryParser().Parse(query), 10)
                Return found.ScoreDocs.Select(Function(hit) searcher.Doc(hit.Doc).Get(Configuration.IdFieldName)).ToArray()
            End Using
        End Function

        <Fact>
        Public Sub SearchFindsItemsWithoutAccentsNorCaseAndNeedsEveryWord()
            Dim folder = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName()))
            Try
                Using configuration As New Configuration(folder)
                    Using writer = configuration.GetIndexWriter()
                        For Each entry In {("1", "Présentation Élève", "Ventes"), ("2", "Élève seul", "Achats")}
                            Dim document As New Document From {
                                New StringField(Configuration.IdFieldName, entry.Item1, Field.Store.YES),
                                New TextField(Configuration.NameFieldName, entry.Item2, Field.Store.YES),
                                New TextField(Configuration.StorageUnitNameFieldName, entry.Item3, Field.Store.YES)}
                            writer.AddDocument(document)
                        Next
                    End Using

                    Assert.Equal({"1"}, Hits(configuration, "PRESENTATION eleve"))
                    Assert.Equal({"2"}, Hits(configuration, "eleve achats"))
                    Assert.Empty(Hits(configuration, "presentation achats"))
                End Using
            Finally
                folder.Delete(True)
            End Try
        End Sub

        <Fact>
        Public Sub ResultsAreOrderedByNameWithNumbersComparedAsNumbers()
            Dim items = {"Slide 10", "slide 2", "Agenda", "Slide 2b"}.Select(Function(n) New Item With {.Name = n}).ToList()
            Dim sorted = ItemSorter.SortItemsAlphanumerically(items).Select(Function(i) i.Name)
            Assert.Equal({"Agenda", "slide 2", "Slide 2b", "Slide 10"}, sorted)
        End Sub

        <Fact>
        Public Sub TagChangesAreWhatWasAddedAndWhatWasRemoved()
            Dim before As New Tags(New Tag("Sales"), New Tag("2024"))
            Dim after As New Tags(New Tag("Sales"), New Tag("Q1"))
            Dim changes = Tags.ComputeChanges(before, after)

            Assert.True(New Tags(New Tag("Q1")).Equals(changes.TagsAdded))
            Assert.True(New Tags(New Tag("2024")).Equals(changes.TagsRemoved))
            ' Applied to an item holding the old tags plus its own, the changes keep its own tag.
            Dim itemTags = New Tags(New Tag("Sales"), New Tag("2024"), New Tag("Own")).Add(changes.TagsAdded).Remove(changes.TagsRemoved)
            Assert.True(New Tags(New Tag("Sales"), New Tag("Q1"), New Tag("Own")).Equals(itemTags))
        End Sub

        <Fact>
        Public Sub FavouritesAreKeptPerLibraryWhateverTheCaseOfItsPath()
            Dim favorites As New Favorites()
            favorites.LibraryPaths("C:\Lib") = New List(Of FavoriteDto) From {New FavoriteDto("a")}

            Assert.True(favorites.ContainsFavorite("a", "c:\lib"))
            Assert.False(favorites.ContainsFavorite("a", "C:\Other"))
            Assert.Equal({"a"}, favorites.GetAllFavoriteIds())
        End Sub
    End Class
End Namespace
