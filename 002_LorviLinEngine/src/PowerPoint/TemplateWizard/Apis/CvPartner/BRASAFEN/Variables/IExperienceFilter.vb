' Takes a sequence of IExperience and a CvFilterData and returns a filtered, sorted sequence; the
' imported CV namespace supplies IExperience.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV

Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.Variables
    Public Interface IExperienceFilter
        Function FilterAndSortExperiences(experiences As IEnumerable(Of IExperience), cvFilterData As CvFilterData) As IEnumerable(Of IExperience)
    End Interface
End Namespace
