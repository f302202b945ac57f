' Maps a field definition from a filter to the matching editor view model. It casts the initial
' value to the type that editor expects and prepares the allowed-value list for constrained text.
' Image-path fields cannot be edited and raise an error instead.
Imports System.ComponentModel
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Logging
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.ContentRepository.Tombstone.PossibleValues
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.InsertEdit.ValidationRules

Namespace PowerpointToolbox.Tombstone.InsertEdit.ViewModels

    Friend Class InsertEditViewModelFactory

        ''' <summary>
        ''' Each field type selects its view model. An initial value of the wrong runtime type makes
        ''' the DirectCast throw.
        ''' </summary>
        Public Shared Function Build(filter As IFilter, validationListener As IValidationListener, initialValue As Object, isEditable As Boolean, isVisible As Boolean, allowAdd As Boolean, noDefaultValue As Boolean) As BaseInsertEditViewModel
            Dim fieldName As String = filter.Field.Name
            Dim fieldFriendlyName As String = filter.Field.FriendlyName
            Dim isRequired As Boolean = filter.Field.IsRequired
            Select Case filter.Field.Type
                Case FieldType.Boolean
                    Return New BooleanViewModel(fieldName, fieldFriendlyName, isRequired, isEditable, isVisible, DirectCast(initialValue, Boolean?))
                Case FieldType.ConstrainedText
                    ' Allowed values are stripped of blanks and sorted alphabetically before
                    ' reaching the editor.
                    Dim values As List(Of String) = DirectCast(filter.PossibleValues, ConstrainedTextPossibleValues).Values.Where(Function(possibleValue) Not String.IsNullOrWhiteSpace(possibleValue)).OrderBy(Function(possibleValue) possibleValue).ToList()
                    Return New ConstrainedTextViewModel(fieldName, fieldFriendlyName, values, isRequired, isEditable, isVisible, allowAdd, validationListener, DirectCast(initialValue, String), noDefaultValue)
                Case FieldType.Date
                    Return New DateViewModel(fieldName, fieldFriendlyName, isRequired, isEditable, isVisible, validationListener, DirectCast(initialValue, Date?))
                Case FieldType.Double
                    Return New NumberViewModel(fieldName, fieldFriendlyName, isRequired, isEditable, isVisible, validationListener, ConvertToDouble(initialValue))
                Case FieldType.Text
                    Return New TextViewModel(fieldName, fieldFriendlyName, isRequired, isEditable, isVisible, validationListener, DirectCast(initialValue, String))
                Case FieldType.ImagePath
                    ' The error is logged before throwing, so the failure is recorded even if a
                    ' caller handles the exception.
                    Log.Error("Cannot add or edit tombstone with a dynamic field.")
                    Throw New ErrorMessageException("Cannot add or edit tombstone with a dynamic field.")
                Case Else
                    ' Any field type not listed above is rejected.
                    Throw New InvalidEnumArgumentException("Type")
            End Select
        End Function

        ''' <summary>
        ''' Initial numbers may arrive as text or as Double. Nothing stays Nothing. Text is parsed
        ''' with the same TextNumberRule parser the editor uses, and unparsable text yields Nothing
        ''' instead of an exception.
        ''' </summary>
        Private Shared Function ConvertToDouble(initialValue As Object) As Double?
            If initialValue Is Nothing Then Return Nothing
            Dim initialValueStr = TryCast(initialValue, String)
            If initialValueStr IsNot Nothing Then
                Dim value As Double
                If TextNumberRule.TryParse(initialValueStr, value) Then
                    Return value
                Else
                    Return Nothing
                End If
            End If
            ' Any other non-string value must be a boxed Double, or the cast throws.
            Return DirectCast(initialValue, Double)
        End Function

    End Class
End Namespace
