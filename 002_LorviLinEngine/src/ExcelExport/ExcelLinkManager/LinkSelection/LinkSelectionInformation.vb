' Immutable snapshot of one PowerPoint selection, telling handlers whether exactly one link is
' selected, the first link's ID, and the slide that was active.
Imports Microsoft.Office.Interop

Namespace ExcelExport.ExcelLinkManager.LinkSelection
    Public Structure LinkSelectionInformation
        Public Sub New(onlyOneLinkIsSelected As Boolean, linkId As String, selectedLinkSlide As MsPowerPoint.Slide)
            Me.OnlyOneLinkIsSelected = onlyOneLinkIsSelected
            Me.FirstSelectedLinkId = linkId
            Me.SelectedLinkSlide = selectedLinkSlide
        End Sub

        Public ReadOnly Property OnlyOneLinkIsSelected As Boolean

        Public ReadOnly Property FirstSelectedLinkId As String

        Public ReadOnly Property SelectedLinkSlide As MsPowerPoint.Slide
    End Structure
End Namespace
