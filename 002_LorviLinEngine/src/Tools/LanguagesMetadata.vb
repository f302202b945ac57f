' Produces a single metadata entry of the form "language: <friendly name>" from the Office
' language ID given at construction.
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Stats.Tracking

Namespace Tools
    Public Class LanguagesMetadata
        Implements IMetadata

        Friend Sub New(msoLanguage As Microsoft.Office.Core.MsoLanguageID)
            Metadata = {$"language: {msoLanguage.FriendlyName()}"}
        End Sub

        Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata
    End Class
End Namespace
