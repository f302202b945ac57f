' Wraps a main id and an optional sub id as one wizard list item so that a category and its
' sub-entries can share a single list. A pair with no sub label is a main item. The sort order
' keeps each main item directly ahead of its own sub items.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.UI.ViewModel
    Public Class HierarchicalPair
        Inherits WizardListItem
        Implements IComparable

        Public ReadOnly Property IsSubItem As Boolean
        Public ReadOnly Property Key As HierarchicalPairKey
        Public ReadOnly Property Label As String
        Public ReadOnly Property SubLabel As String
        Public ReadOnly Property SearchName As String
            Get
                Return DisplayName.GetNormalizedString()
            End Get
        End Property

        ''' <summary>
        ''' A Nothing subLabel makes a main item. For example, label "Sales" with sub label "North"
        ''' gets the text "Sales - North", while "Sales" with Nothing stays "Sales".
        ''' </summary>
        Public Sub New(label As String, mainId As String, subLabel As String, subId As String)
            Me.New(New HierarchicalPairKey(mainId, subId), label, subLabel)
        End Sub

        Private Sub New(hierarchicalPairKey As HierarchicalPairKey, labelText As String, subLabelText As String)
            MyBase.New(hierarchicalPairKey.DisplayName,
                       If(subLabelText Is Nothing, labelText, String.Format("{0} - {1}", labelText, subLabelText)),
                       Nothing)
            Me.Key = hierarchicalPairKey
            Me.Label = labelText
            Me.SubLabel = subLabelText
            Me.IsSubItem = subLabelText IsNot Nothing
        End Sub

        ''' <summary>
        ''' Orders by Label first, and on a tie the main item comes first. A Nothing argument sorts
        ''' first, and an argument that is not a HierarchicalPair makes CType throw
        ''' InvalidCastException.
        ''' </summary>
        Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
            If obj Is Nothing Then Return 1
            Dim otherItem = CType(obj, HierarchicalPair)
            Dim comparisonResult = Label.CompareTo(otherItem.Label)
            If comparisonResult <> 0 Then Return comparisonResult
            ' When the labels are equal and this item is a main item, it returns -1 without
            ' checking the other item. So "Sales" sorts before "Sales - North".
            If Not IsSubItem Then Return -1
            If Not otherItem.IsSubItem Then Return 1
            Return SubLabel.CompareTo(otherItem.SubLabel)
        End Function
    End Class
End Namespace
