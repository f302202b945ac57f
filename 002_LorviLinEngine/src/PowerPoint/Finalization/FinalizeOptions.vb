' Holds the choices for one finalization run. FinalizerBase reads each flag to decide which
' cleanup steps run on the temporary copy and whether only the selected slides are kept.
' FinalizeMetadata turns every public property into name-value text through reflection, so any new
' property shows up there without further changes.
Namespace PowerPoint.Finalization
    Public Class FinalizeOptions

        Public Sub New(shouldUpdate As Boolean,
                       shouldRemoveCrossRef As Boolean,
                       shouldRemoveDividers As Boolean,
                       shouldDeleteExcelExport As Boolean,
                       shouldDeletePowerBiExport As Boolean,
                       shouldRemoveNotesAndCommentsChecked As Boolean,
                       fileFormat As PresentationFileFormat,
                       shouldSendMail As Boolean,
                       slideSelectionMode As SlidesSelectionMode)

            Me.ShouldUpdate = shouldUpdate
            Me.ShouldRemoveCrossRef = shouldRemoveCrossRef
            Me.ShouldRemoveDividers = shouldRemoveDividers
            Me.ShouldDeleteExcelExport = shouldDeleteExcelExport
            Me.ShouldDeletePowerBiExport = shouldDeletePowerBiExport
            ' The parameter name differs from the property it sets; this one flag removes both
            ' notes and comments together.
            Me.ShouldRemoveNotesAndComments = shouldRemoveNotesAndCommentsChecked
            Me.FileFormat = fileFormat
            ' No code here reads this value, and FinalizeMetadata leaves its value out of the
            ' metadata text.
            Me.ShouldSendMail = shouldSendMail
            Me.SlideSelectionMode = slideSelectionMode
        End Sub

        Public Property ShouldUpdate As Boolean
        Public Property ShouldRemoveCrossRef As Boolean
        Public Property ShouldRemoveDividers As Boolean
        Public Property ShouldDeleteExcelExport As Boolean
        Public Property ShouldDeletePowerBiExport As Boolean
        Public Property ShouldRemoveNotesAndComments As Boolean
        Public Property FileFormat As PresentationFileFormat
        Public Property ShouldSendMail As Boolean
        Public Property SlideSelectionMode As SlidesSelectionMode
    End Class
End Namespace
