' A slide part is either a slide from the library or a slide clone.
Namespace PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition
    <Serializable()>
    Public Enum SlidePartType
        SlideFromLibrary
        SlideClone
    End Enum
End Namespace
