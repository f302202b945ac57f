' Clears the highlighting on a text location's range. The work runs inside a backup of the user's
' current selection, and failures are logged instead of rethrown.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.SelectionBackUp

Namespace PowerpointToolbox.SlideCheck.Fixers

Friend Class HighlightedTextFixer : Inherits TextFixer

    Public Overrides ReadOnly Property Context As String
        Get
            Return "" ' Not displayed on context panel
        End Get
    End Property

    Public Sub New(location As ITextLocation)
        MyBase.New(location)
    End Sub

    Public Overrides Sub Fix()
        Dim selectionBackUp As New CurrentSelectionBackUp()
        Try
            selectionBackUp.PerformWithBackUp(AddressOf ClearLocationHighLight)
        Catch ex As Exception
            Log.Error("An exception occurred while clearing location highlight.", ex, "Fix", "F:\WorkDir\1\s\Engine\PowerPoint\SlideCheck\Fixers\HighlightedTextFixer.vb", 23)
        End Try
    End Sub

    Private Sub ClearLocationHighLight()
        ' The slide is focused before the highlight is cleared, and that happens inside the
        ' selection backup.
        Location.Slide.Focus()
        Location.SubTextRange.ClearHighlight()
    End Sub

End Class

End Namespace
