' Runs a single-selection search bar. Each filter pass keeps the items whose normalized display
' name contains the whole normalized search text. When exactly one item is left, it becomes the
' popup item and the selected item, and its display name is copied into the search text. Clearing
' the text clears the selection, while other non-matching text leaves it in place. HasWrongText
' lets callers detect text that no longer equals the selected name.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Input
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.UI.ViewModel
Public Class SearchBarViewModel
    Inherits SearchBarViewModelBase(Of IWizardListItem)


    Public Property SelectedItem As IWizardListItem

    Public Property SelectedPopupItem As IWizardListItem

    Public Property FilteredItems As IEnumerable(Of IWizardListItem)


    Public ReadOnly Property SearchTextFromSelection As ICommand

    Public Sub New(items As IEnumerable(Of IWizardListItem))
        MyBase.New(items)

        FilteredItems = AllItems

        _SearchTextFromSelection = New ActionCommand(Sub(item) SetSearchTextFromSelection(DirectCast(item, IWizardListItem)),
                                                        True,
                                                        "Template Wizard search bar search text from selected")
    End Sub

    Public Sub UpdateFromList()
        DisplayItemIfSingle()
    End Sub

    Protected Overrides Sub FilterItems()
        FilteredItems = GetFilteredItems()

        ' A single match is committed at once, without the user picking it from the popup.
        If FilteredItems.Count = 1 Then
            SelectedPopupItem = FilteredItems(0)
            SetSearchTextFromSelection(SelectedPopupItem)
        Else
            SelectedPopupItem = Nothing

            ' With several or no matches and non-empty text, the earlier SelectedItem is kept;
            ' HasWrongText then reports the mismatch.
            If String.IsNullOrEmpty(SearchText) Then
                SelectedItem = Nothing
            End If
        End If

        IsListVisible = FilteredItems.Any

        ' All four properties are announced together because any of them may have changed in the
        ' branches above.
        NotifyPropertiesChanged(NameOf(IsListVisible), NameOf(SelectedPopupItem), NameOf(FilteredItems), NameOf(SelectedItem))

    End Sub

    Protected Overridable Function GetFilteredItems() As IEnumerable(Of IWizardListItem)
        ' With only one item, every search returns it. For example, with one item "Alpha" and text
        ' "zzz", FilterItems selects "Alpha" and replaces the text with "Alpha".
        If String.IsNullOrEmpty(SearchText) OrElse AllItems.Count = 1 Then
            Return AllItems
        Else
            ' Unlike the multi-selection search, the text is not split into words, so "bar foo"
            ' does not match "foo bar".
            Return (From item As IWizardListItem In AllItems
                    Where item.DisplayName.GetNormalizedString().Contains(SearchText.GetNormalizedString())).ToList()
        End If
    End Function

    Private Sub SetSearchTextFromSelection(item As IWizardListItem)
        ' A Nothing item is ignored, leaving both the text and the selection unchanged.
        If item IsNot Nothing Then
            SearchText = item.DisplayName
            SelectedItem = item

            NotifyPropertyChanged(NameOf(SelectedItem))
        End If
    End Sub

    ''' <summary>
    ''' Selects the item only when the source holds exactly one item. The current search text does
    ''' not matter.
    ''' </summary>
    Private Sub DisplayItemIfSingle()
        If AllItems.Count = 1 Then
            SelectedPopupItem = AllItems.First
            SetSearchTextFromSelection(SelectedPopupItem)
        End If
    End Sub

    ''' <summary>
    ''' The comparison is exact and not normalized. For example, no selection with text "abc" gives
    ''' True, and a selection "Alpha" with text "alpha" also gives True.
    ''' </summary>
    Public Function HasWrongText() As Boolean
        If SelectedItem Is Nothing Then
            Return Not String.IsNullOrEmpty(SearchText)
        Else
            Return SearchText <> SelectedItem.DisplayName
        End If
    End Function
End Class
End Namespace
