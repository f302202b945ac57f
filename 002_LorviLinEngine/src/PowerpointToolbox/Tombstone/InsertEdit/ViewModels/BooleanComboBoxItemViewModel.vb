' Defines the entries of a yes/no combo box: a localized caption paired with a nullable Boolean.
' The factory method builds the standard list, optionally with a blank choice.
Imports LorviLin.Common

Namespace PowerpointToolbox.Tombstone.InsertEdit.ViewModels

    Public Class BooleanComboBoxItemViewModel

        Public Property Text As String
        Public Property Value As Boolean?

        Public Shared Function CreateItems(includeNullItem As Boolean) As List(Of BooleanComboBoxItemViewModel)
            Dim items As New List(Of BooleanComboBoxItemViewModel)()

            ' The blank entry carries Nothing, so an optional field can be left unanswered.
            If includeNullItem Then
                items.Add(New BooleanComboBoxItemViewModel() With {.Text = String.Empty, .Value = Nothing})
            End If

            items.Add(New BooleanComboBoxItemViewModel() With {.Text = Language.Messages.PowerPoint.Tombstone.Yes, .Value = True})
            items.Add(New BooleanComboBoxItemViewModel() With {.Text = Language.Messages.PowerPoint.Tombstone.No, .Value = False})
            Return items
        End Function

    End Class

End Namespace
