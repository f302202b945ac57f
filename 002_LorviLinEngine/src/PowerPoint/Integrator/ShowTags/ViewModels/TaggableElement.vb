' Presents one PowerPoint object's tags as a sorted observable list of Tag rows and edits the
' underlying Tags collection. Every change, whether made here or through a Tag's callback, ends in
' UpdateElementTagsCollection, which rebuilds the rows from PowerPoint rather than patching them.
' A single space serves as the placeholder key and value for blank entries, and that row is kept
' last.
Imports System.Collections.ObjectModel
Imports LorviLin.Common.Wpf

Namespace PowerPoint.Integrator.ShowTags.ViewModels
Public Class TaggableElement
    Inherits NotifyPropertyChangedBase

    Private Const EmptyTagKey As String = " "

    Sub New(elementTitle As String, elementTags As Microsoft.Office.Interop.PowerPoint.Tags)

        SortedTags = New ObservableCollection(Of Tag)()
        Me.Title = elementTitle
        _Tags = elementTags
        UpdateElementTagsCollection()
    End Sub


    Private ReadOnly Property Tags As Microsoft.Office.Interop.PowerPoint.Tags

    Private Sub UpdateElementTagsCollection()

        SortedTags.Clear()
        Dim elementTagsCollection As List(Of Tag) = GetAllElementTags(Tags)
        Dim elementTagsSortedAlphabetically = elementTagsCollection.OrderBy(Function(t) t.Key).ToList()
        ' OrderBy with the default comparer would put the space key first, so it is moved to the
        ' end; for keys "B", " ", "A" the order becomes A, B, space.
        Dim emptyTag = elementTagsSortedAlphabetically.SingleOrDefault(Function(t) t.Key = EmptyTagKey)
        If emptyTag IsNot Nothing Then
            elementTagsSortedAlphabetically.Remove(emptyTag)
            elementTagsSortedAlphabetically.Add(emptyTag)
        End If
        For Each sortedTag In elementTagsSortedAlphabetically
            SortedTags.Add(sortedTag)
        Next
        NotifyPropertiesChanged("SortedTags")
        NotifyPropertiesChanged("HasTags")
    End Sub

    Private Function GetAllElementTags(pptTags As Microsoft.Office.Interop.PowerPoint.Tags) As List(Of Tag)
        Dim tagCount = pptTags.Count
        Dim list As New List(Of Tag)
        ' PowerPoint's Tags collection is indexed from 1.
        For i As Integer = 1 To tagCount
            Dim key = pptTags.Name(i)
            Dim value = pptTags(key)
            Dim elementTag = New Tag(key, value, pptTags, AddressOf UpdateElementTagsCollection)
            list.Add(elementTag)
        Next
        Return list
    End Function

    Public Sub DeleteAllTags()
        Dim tagCount = Tags.Count
        ' Deleting from the highest index down keeps the remaining indices valid while entries are
        ' removed.
        For index = tagCount To 1 Step -1
            Dim key = Tags.Name(index)
            Tags.Delete(key)
        Next
        UpdateElementTagsCollection()
    End Sub

    Public Function GetWholeString() As String
        Dim tagCount = Tags.Count
        Dim list As New List(Of String)
        For i As Integer = 1 To tagCount
            Dim key = Tags.Name(i)
            Dim value = Tags.Item(key)
            ' Values here are the raw stored strings, one "key = value" line per tag.
            list.Add($"{key} = {value}")
        Next

        Return String.Join(vbNewLine, list)
    End Function

    Public Sub AddTag()
        Tags.Add(EmptyTagKey, EmptyTagKey)
        UpdateElementTagsCollection()
    End Sub

    Public Sub AddTag(key As String, value As String)
        ' An empty or null value is stored as the space placeholder.
        If String.IsNullOrEmpty(value) Then
            Tags.Add(key, EmptyTagKey)
        Else
            Tags.Add(key, value)
        End If
        UpdateElementTagsCollection()

    End Sub


    Public Property Title As String

    Public ReadOnly Property HasTags As Boolean
        Get
            Return SortedTags.Any()
        End Get
    End Property

    Public Property SortedTags As ObservableCollection(Of Tag)
End Class
End Namespace
