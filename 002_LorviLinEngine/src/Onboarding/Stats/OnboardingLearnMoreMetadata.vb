' Statistics metadata for a "learn more" action: a feature name paired with the Office application
' it came from.
Imports LorviLin.Common.Enums
Imports LorviLin.Stats.Tracking

Namespace Onboarding.Stats
    Public Class OnboardingLearnMoreMetadata
        Implements IMetadata

        Friend Const ExcelToPowerPointOrWordLinkFeatureName As String = "Excel to PowerPoint/Word Link"

        Public Sub New(featureName As String, application As OfficeAppType)
            ' Array order is fixed: index 0 holds the feature name and index 1 holds the
            ' application enum's name.
            Metadata = {featureName, application.ToString}
        End Sub

        Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata
    End Class
End Namespace
