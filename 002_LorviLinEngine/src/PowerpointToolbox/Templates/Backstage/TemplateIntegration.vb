Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange

Namespace PowerpointToolbox.Templates.Backstage
    ''' <summary>
    ''' Takes PowerPoint templates installed by a customization into use.
    ''' </summary>
    Public NotInheritable Class TemplateIntegration
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Called once a customization's templates are copied into the configuration folder: the
        ''' template list and the default template are read again from there when PowerPoint next
        ''' asks for them.
        ''' </summary>
        Public Shared Sub InstallAtConfigUpdate()
            TemplatesAndStylesChangeHandler.Instance.SignalPowerPointTemplatesOutOfDate()
            TemplatesAndStylesChangeHandler.Instance.SignalPowerPointDefaultTemplateHasChanged()
            TemplatesAndStylesChangeHandler.Instance.DispatchEventIfNeeded()
        End Sub
    End Class
End Namespace
