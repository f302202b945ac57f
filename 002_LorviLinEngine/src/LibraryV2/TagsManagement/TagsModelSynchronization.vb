' Converts between the Tags model and tag view models. It also applies added and removed tags to a
' stored item and reports whether anything was applied.
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels

Namespace LibraryV2.TagsManagement
    Friend Class TagsModelSynchronization
        Implements ITagsModelSynchronization

        Public Function CreateViewModel(tags As Tags) As ITagsViewModel Implements ITagsModelSynchronization.CreateViewModel
            ' A null tag set gives a null view model instead of an exception.
            If tags Is Nothing Then Return Nothing

            ' ToHashSet drops duplicate tags, so each one appears once in the view.
            Dim tagVms = tags.ToHashSet() _
                .Select(Function(tag) New TagViewModel(tag.Name)) _
                .ToArray()

            Return New TagsViewModel(tagVms)
        End Function

        Public Function UpdateTags(storedItem As IStoredItem, tagsAdded As Tags, tagsRemoved As Tags) As Boolean Implements ITagsModelSynchronization.UpdateTags
            ' Skips the update when nothing is to be removed and the item already contains the
            ' added tags. For example, item {a,b}, added {a} and removed {} returns False.
            If Not tagsRemoved.Any() AndAlso storedItem.Tags.Contains(tagsAdded) Then Return False
            storedItem.Tags.Add(tagsAdded).Remove(tagsRemoved)
            ' Reports True whenever removals exist, even if none of them were present on the item.
            Return True
        End Function
    End Class
End Namespace
