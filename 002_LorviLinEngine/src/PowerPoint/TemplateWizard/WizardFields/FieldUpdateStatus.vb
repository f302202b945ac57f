Namespace PowerPoint.TemplateWizard.WizardFields
    ''' <summary>
    ''' Load state of a field's list: the content provider raises IsLoaded or UpdateFailed once its
    ''' items are in or could not be read, and the flags keep that outcome for view models made later.
    ''' </summary>
    Public Class FieldUpdateStatus

        Public Event IsLoaded()
        Public Event UpdateFailed()

        Public ReadOnly Property IsAlreadyLoaded As Boolean
        Public ReadOnly Property UpdateAlreadyFailed As Boolean

        Public Sub RaiseIsLoaded()
            _IsAlreadyLoaded = True
            RaiseEvent IsLoaded()
        End Sub

        Public Sub RaiseUpdateFailed()
            _UpdateAlreadyFailed = True
            RaiseEvent UpdateFailed()
        End Sub

    End Class
End Namespace
