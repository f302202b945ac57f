' Carries one tracking metadata value, whether text was present, stored as the Boolean's string
' form "True" or "False".
Imports LorviLin.Stats.Tracking

Namespace Excel.ExplorerPane.Views
    Public Class ExplorerPaneMetadata
        Implements IMetadata

        Public Sub New(hasText As Boolean)
            Metadata = {hasText.ToString()}
        End Sub

        Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata
    End Class
End Namespace
