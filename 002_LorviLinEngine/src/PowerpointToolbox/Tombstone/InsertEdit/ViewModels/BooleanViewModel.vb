' Edits a Boolean field through a combo box built from the Yes/No items. An optional field gets a
' blank first item. The selected item's nullable Boolean is the field's value.
Imports System.Collections.ObjectModel
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.InsertEdit.ViewModels

Namespace PowerpointToolbox.Tombstone.InsertEdit.ViewModels

    Friend Class BooleanViewModel
        Inherits BaseInsertEditViewModel

        Public Property ItemsSource As ObservableCollection(Of BooleanComboBoxItemViewModel)
        Public Property SelectedItem As BooleanComboBoxItemViewModel

        ''' <summary>
        ''' Tells the combo box to show each item's Text property.
        ''' </summary>
        Public ReadOnly Property DisplayMemberPath As String = "Text"

        Public Overrides ReadOnly Property Value As Object
            Get
                Return SelectedItem.Value
            End Get
        End Property

        Public Sub New(fieldName As String, friendlyName As String, isRequired As Boolean, isEditable As Boolean, isVisible As Boolean, initialValue As Boolean?)
            MyBase.New(fieldName, friendlyName, isRequired, isEditable, isVisible)
            ItemsSource = New ObservableCollection(Of BooleanComboBoxItemViewModel)

            ' Optional fields (isRequired False) get the blank item, giving blank, Yes, No;
            ' required fields get only Yes, No.
            For Each comboItem In BooleanComboBoxItemViewModel.CreateItems(Not isRequired)
                ItemsSource.Add(comboItem)
            Next

            If initialValue IsNot Nothing Then
                ' Picks the one non-blank item whose value equals the initial one, so True selects
                ' Yes.
                SelectedItem = ItemsSource.Single(Function(item) item.Value IsNot Nothing AndAlso item.Value.Value = initialValue.Value)
            Else
                ' With no initial value, an optional field starts blank and a required field
                ' starts on Yes.
                SelectedItem = ItemsSource.FirstOrDefault
            End If
        End Sub
    End Class
End Namespace
