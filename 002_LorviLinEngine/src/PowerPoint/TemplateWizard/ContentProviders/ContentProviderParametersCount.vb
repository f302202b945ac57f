' Immutable holder of two counts, mandatory and optional parameters, set once in the constructor
' and exposed read-only.
Namespace PowerPoint.TemplateWizard.ContentProviders
    Friend Class ContentProviderParametersCount
        Public ReadOnly Property MandatoryCount As Integer
        Public ReadOnly Property OptionalCount As Integer

        Public Sub New(mandatoryCount As Integer, optionalCount As Integer)
            Me.MandatoryCount = mandatoryCount
            Me.OptionalCount = optionalCount
        End Sub
    End Class
End Namespace
