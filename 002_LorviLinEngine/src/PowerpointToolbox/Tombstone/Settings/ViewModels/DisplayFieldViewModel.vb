' Wraps one repository field as a row of the tombstone settings list. The constructor copies the
' field's friendly name, required flag and a UI text for its type once, and shared localized
' tooltip texts serve the row's buttons.
Imports LorviLin.ContentRepository.FilteringModel

Namespace PowerpointToolbox.Tombstone.Settings.ViewModels
    Public Class DisplayFieldViewModel
        Public Shared ReadOnly Property IsRequiredTooltip As String = Common.Language.Messages.PowerPoint.Tombstone.Settings.IsRequired
        Public Shared ReadOnly Property EditTooltip As String = Common.Language.Messages.PowerPoint.Tombstone.Settings.EditFieldNameTitle
        Public Shared ReadOnly Property DeleteTooltip As String = Common.Language.Messages.PowerPoint.Tombstone.Settings.DeleteFieldNameTitle
        Public Shared ReadOnly Property MoveUpTooltip As String = Common.Language.Messages.PowerPoint.Tombstone.Settings.MoveUp
        Public Shared ReadOnly Property MoveDownTooltip As String = Common.Language.Messages.PowerPoint.Tombstone.Settings.MoveDown

        ''' <summary>
        ''' FriendlyName and Type are fixed here and can't change afterwards. IsRequired is only the
        ''' initial value and stays writable.
        ''' </summary>
        Friend Sub New(sourceField As IField)
            Me.Field = sourceField
            Me.IsRequired = sourceField.IsRequired
            Me._FriendlyName = sourceField.FriendlyName
            Me._Type = sourceField.Type.ToUIString
        End Sub

        ''' <summary>
        ''' This identifier is what the settings window passes back to the service for rename, move,
        ''' delete and required-flag edits.
        ''' </summary>
        Public ReadOnly Field As IFieldID

        Public ReadOnly Property FriendlyName As String

        Public ReadOnly Property Type As String

        Public Property IsRequired As Boolean
    End Class
End Namespace
