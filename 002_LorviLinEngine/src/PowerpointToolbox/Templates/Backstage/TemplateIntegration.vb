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

        ''' <summary>
        ''' PowerPoint makes its new blank presentations from Blank.potx in the user's templates
        ''' folder: the default LorviLin template is copied there. Nothing changes without a
        ''' default template.
        ''' </summary>
        Public Shared Sub MakeDefaultLorvilinTemplateTheDefaultPptTemplate()
            Dim defaultTemplate = TemplateList.GetInstance(False).GetTemplateListDefault().GetDefaultTemplateOrNothing()
            If defaultTemplate Is Nothing Then Return
            Dim userTemplatesFolder = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Templates")
            IO.Directory.CreateDirectory(userTemplatesFolder)
            IO.File.Copy(defaultTemplate.TemplatePath, IO.Path.Combine(userTemplatesFolder, "Blank.potx"), True)
        End Sub
    End Class
End Namespace
