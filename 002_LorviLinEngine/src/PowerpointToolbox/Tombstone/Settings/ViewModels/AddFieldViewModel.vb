' Holds the input for a field being added (its type, display name and required flag), plus one
' shared list of type choices with UI names.
Namespace PowerpointToolbox.Tombstone.Settings.ViewModels

    Public Class AddFieldViewModel

        Public Shared ReadOnly Property Types As IEnumerable(Of KeyValuePair(Of LorviLin.ContentRepository.FilteringModel.FieldType, String)) = FieldTypeExtension.GetFieldTypesWithUiNames()
        Public Property SelectedType As LorviLin.ContentRepository.FilteringModel.FieldType
        Public Property FriendlyName As String
        Public Property IsRequired As Boolean

    End Class
End Namespace
