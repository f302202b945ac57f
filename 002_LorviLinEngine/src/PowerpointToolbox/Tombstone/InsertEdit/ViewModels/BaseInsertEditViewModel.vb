' Base for the editor of one metadata field in the insert/edit dialog. It holds the field's key,
' its label and whether it can be edited or seen. Subclasses expose the current value and may
' override validation.
Namespace PowerpointToolbox.Tombstone.InsertEdit.ViewModels

    Public MustInherit Class BaseInsertEditViewModel

        Public ReadOnly FieldName As String

        Public ReadOnly Property FriendlyFieldName As String
        Public ReadOnly Property FriendlyFieldNameWithRequiredMarker As String
        Public ReadOnly Property IsEditable As Boolean
        Public ReadOnly Property IsVisible As Boolean
        ''' <summary>
        ''' Empty unless a subclass supplies its own error text.
        ''' </summary>
        Public Overridable ReadOnly Property ValidationDescription As String

        Public MustOverride ReadOnly Property Value As Object

        ''' <summary>
        ''' Fields without validation rules always accept their input.
        ''' </summary>
        Public Overridable Function IsInputValid() As Boolean
            Return True
        End Function

        Protected Sub New(fieldName As String, friendlyName As String, isRequired As Boolean, isEditable As Boolean, isVisible As Boolean)
            Me.FieldName = fieldName
            Me._FriendlyFieldName = friendlyName
            Me._IsEditable = isEditable
            Me._IsVisible = isVisible
            ' Required fields get a trailing asterisk, e.g. "Client" becomes "Client*"; optional
            ' fields keep the plain label.
            Me._FriendlyFieldNameWithRequiredMarker = friendlyName + If(isRequired, "*", "")
            Me._ValidationDescription = String.Empty
        End Sub
    End Class

End Namespace
