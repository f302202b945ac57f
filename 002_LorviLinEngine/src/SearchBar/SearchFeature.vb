' Wraps the constructor arguments into one SearchFeatureProperties object, which is the only
' member the ISearchFeature contract exposes.
Imports LorviLin.Engine.Tools.UI.Validation.Requirements

Namespace SearchBar
    Public Class SearchFeature
        Implements ISearchFeature

        Public Property SearchFeatureProperties As SearchFeatureProperties Implements ISearchFeature.SearchFeatureProperties

        Public Sub New(name As String, quickAccessKey As String, action As Action, requirementsSequence As RequirementsSequence)
            SearchFeatureProperties = New SearchFeatureProperties(name, quickAccessKey, action, requirementsSequence)
        End Sub
    End Class
End Namespace
