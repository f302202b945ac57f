' Copies a sequence of ids into an array and exposes it as tracking metadata.
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.TemplateWizard
    Public Class TemplateWizardMetadata
        Implements IMetadata

        Friend Sub New(ids As IEnumerable(Of String))
            ' ToArray takes a copy now, so later changes to the source sequence do not reach
            ' Metadata.
            _Metadata = ids.ToArray()
        End Sub

        Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata
    End Class
End Namespace
