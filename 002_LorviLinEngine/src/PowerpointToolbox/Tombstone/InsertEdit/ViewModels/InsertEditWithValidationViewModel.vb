' Base for field editors whose input is validated on every change. It keeps the required flag for
' subclasses. After each check it reports the editor to an optional listener, which refreshes the
' dialog's error display.
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.InsertEdit.ValidationRules

Namespace PowerpointToolbox.Tombstone.InsertEdit.ViewModels

    Public MustInherit Class InsertEditWithValidationViewModel
        Inherits BaseInsertEditViewModel

        Private ReadOnly _callbackOnValidation As IValidationListener
        Protected ReadOnly IsRequired As Boolean


        Protected Sub New(fieldName As String, friendlyName As String, isRequired As Boolean, isEditable As Boolean, isVisible As Boolean, callbackOnValidation As IValidationListener)
            MyBase.New(fieldName, friendlyName, isRequired, isEditable, isVisible)
            _callbackOnValidation = callbackOnValidation
            Me.IsRequired = isRequired

        End Sub

        ''' <summary>
        ''' Invalid input throws ArgumentException out of the calling setter. The Finally still
        ''' notifies the listener first, so the error display is refreshed whether the input passed
        ''' or failed.
        ''' </summary>
        Protected Sub CheckValidation()
            Try
                If Not IsInputValid() Then
                    Throw New ArgumentException("Input not valid")
                End If
            Finally
                NotifyValidationOccured()
            End Try
        End Sub

        Protected Sub NotifyValidationOccured()
            If _callbackOnValidation IsNot Nothing Then
                ' Passes the editor itself, so the listener can read its validity and
                ' ValidationDescription.
                _callbackOnValidation.RefreshErrorMessageAndNotify(Me)
            End If
        End Sub
    End Class
End Namespace
