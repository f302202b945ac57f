' Defines two immutable records. LinkInformation holds one link's update result, its candidate
' sources and the source availability. LinkUpdate pairs a link with its slide before and after an
' update. All properties are set only in the constructors.
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.ImportExcel.UpdateAll
Imports LorviLin.Engine.ImportExcel.Source.SourceAvailability

Namespace ExcelExport.ExcelLinkManager.Repository

    ''' <summary>
    ''' GoToSourceIssueDisplayer builds one with an empty PotentialSourcesInfo and the link's
    ''' exported data ID as OldLinkId.
    ''' </summary>
    Public Class LinkInformation
        Public ReadOnly Property OldLinkId As String
        Public ReadOnly Property UpdatedLink As ILorviLinLink
        Public ReadOnly Property PotentialSourcesInfo As ObjectModel.ReadOnlyCollection(Of SourceInfo)
        Public ReadOnly Property Result As UpdateResult
        Public ReadOnly Property SourceAvailabilityType As SourceAvailabilityType

        Public Sub New(oldLinkId As String,
                       updatedLink As ILorviLinLink,
                       potentialSourcesInfo As ObjectModel.ReadOnlyCollection(Of SourceInfo),
                       result As UpdateResult,
                       sourceAvailabilityType As SourceAvailabilityType)
            Me.OldLinkId = oldLinkId
            Me.UpdatedLink = updatedLink
            Me.PotentialSourcesInfo = potentialSourcesInfo
            Me.Result = result
            Me.SourceAvailabilityType = sourceAvailabilityType
        End Sub

    End Class

    ''' <summary>
    ''' Both sides are stored as given, and the constructor does not check them.
    ''' </summary>
    Public Class LinkUpdate
        Public Sub New(oldLinkWithAssociatedSlide As LinkWithAssociatedSlide, newLinkWithAssociatedSlide As LinkWithAssociatedSlide)
            Me.OldLinkWithAssociatedSlide = oldLinkWithAssociatedSlide
            Me.NewLinkWithAssociatedSlide = newLinkWithAssociatedSlide
        End Sub
        Public ReadOnly Property OldLinkWithAssociatedSlide As LinkWithAssociatedSlide
        Public ReadOnly Property NewLinkWithAssociatedSlide As LinkWithAssociatedSlide
    End Class

End Namespace
