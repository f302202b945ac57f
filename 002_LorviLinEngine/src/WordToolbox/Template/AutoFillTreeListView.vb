Imports System.Windows
Imports System.Windows.Controls

Namespace WordToolbox.Template
    ''' <summary>
    ''' The AutoDoc user panel's tree: one AutoFillTreeViewItem a question (filler) of the option
    ''' set, under an item for its group when it has one. Fillers are numbered in order, for Tab
    ''' navigation; the panel hears of an answer changed (OptionFillerUpdated) or a filler chosen
    ''' (OptionFillerSelected).
    ''' </summary>
    <Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
    Public Class AutoFillTreeListView
        Inherits TreeView

        Private ReadOnly _fillers As New List(Of AutoFillTreeViewItem)
        Private ReadOnly _groups As New List(Of AutoFillTreeViewItem)

        Public Event OptionFillerUpdated As Action(Of AutoFillTreeViewItem)
        Public Event OptionFillerSelected As Action(Of AutoFillTreeViewItem)

        Public Sub New(optionSet As AutoFillOptionSet, commentHeader As TextBlock, commentBox As RichTextBox)
            For Each autoFillOption In optionSet.AutoFillOptions
                Dim filler As New AutoFillTreeViewItem(autoFillOption, Me) With {
                    .Comment = autoFillOption.Comment2, .CommentTextBlock = commentHeader, .CommentRTB = commentBox}
                _fillers.Add(filler)
                AddHandler filler.FillerContentChanged, Sub(changed) RaiseEvent OptionFillerUpdated(changed)
                AddHandler filler.Selected, Sub(sender, e) If e.OriginalSource Is filler Then RaiseEvent OptionFillerSelected(filler)
                If String.IsNullOrEmpty(autoFillOption.Group) Then
                    Items.Add(filler)
                Else
                    Dim group = _groups.FirstOrDefault(Function(g) g.Group = autoFillOption.Group)
                    If group Is Nothing Then
                        group = New AutoFillTreeViewItem(autoFillOption.Group, Me) With {.CommentTextBlock = commentHeader, .CommentRTB = commentBox}
                        _groups.Add(group)
                        Items.Add(group)
                    End If
                    filler.IsChild = True
                    group.Items.Add(filler)
                    group.Refresh()
                End If
            Next
        End Sub

        ''' <summary>
        ''' The index the next filler made gets.
        ''' </summary>
        Public ReadOnly Property CurrentFillerIndex As Integer
            Get
                Return _fillers.Count
            End Get
        End Property

        Public Function GetNextFiller(index As Integer) As AutoFillTreeViewItem
            Return _fillers((index + 1) Mod _fillers.Count)
        End Function

        Public Function GetPreviousFiller(index As Integer) As AutoFillTreeViewItem
            Return _fillers((index - 1 + _fillers.Count) Mod _fillers.Count)
        End Function

        Public Sub UnhighlightAllFillers()
            For Each filler In _fillers
                filler.UnhighlightPanel()
            Next
        End Sub

        ''' <summary>
        ''' Selects the first unanswered filler after the selected one, going round; False when
        ''' every filler is answered.
        ''' </summary>
        Public Function SelectNextIncompleteFiller() As Boolean
            Dim start = _fillers.FindIndex(Function(f) f.IsSelected)
            For offset = 1 To _fillers.Count
                Dim filler = _fillers((start + offset + _fillers.Count) Mod _fillers.Count)
                If Not filler.IsCompleted Then
                    filler.SelectMe()
                    Return True
                End If
            Next
            Return False
        End Function

        Public Sub ExpandOrCollaspseAllGroups(expand As Boolean)
            For Each group In _groups
                group.IsExpanded = expand
                group.Refresh()
            Next
        End Sub

        ''' <summary>
        ''' Hides the answered fillers, and the groups left empty, or shows them all again.
        ''' </summary>
        Public Sub FilterIncompleteFillers(onlyIncomplete As Boolean)
            For Each filler In _fillers
                filler.Visibility = If(onlyIncomplete AndAlso filler.IsCompleted, Visibility.Collapsed, Visibility.Visible)
            Next
            For Each group In _groups
                Dim anyShown = group.Items.OfType(Of AutoFillTreeViewItem).Any(Function(f) f.Visibility = Visibility.Visible)
                group.Visibility = If(anyShown, Visibility.Visible, Visibility.Collapsed)
            Next
        End Sub
    End Class
End Namespace
