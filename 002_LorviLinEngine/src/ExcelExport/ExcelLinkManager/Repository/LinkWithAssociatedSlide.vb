Imports System.Collections.ObjectModel
Imports Microsoft.Office.Interop

Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.UpdateAll
Imports LorviLin.Engine.ImportExcel.LorviLinLink

Namespace ExcelExport.ExcelLinkManager.Repository

    ''' <summary>
    ''' An Excel chart or Excel table exported in PowerPoint and its associated <see cref="PowerPoint.Slide"/>.
    ''' </summary>
    Public Class LinkWithAssociatedSlide

        ''' <summary>
        ''' Get the ID of the exported data
        ''' </summary>
        Public ReadOnly Property Id As String
            Get
                Return LorviLinLink.ExportedData.ID
            End Get
        End Property

        ''' <summary>
        ''' Get the associated <see cref="LorviLinLink"/>.
        ''' </summary>
        Public ReadOnly Property LorviLinLink As ILorviLinLink

        ''' <summary>
        ''' Get the associated slide.
        ''' </summary>
        Public ReadOnly Property NativeSlide As MsPowerPoint.Slide

        ''' <summary>
        ''' Get or set current status of the item (updating and updated state).
        ''' </summary>
        Public Property Status As UpdateStatus = UpdateStatus.NotUpdated

        ''' <summary>
        ''' Get the potential <see cref="ImportExcel.UpdateAll.SourceInfo"/> associated to this link (if no source, then list is empty)
        ''' </summary>
        Public ReadOnly Property PotentialSourcesInfo As ReadOnlyCollection(Of SourceInfo)

        Public ReadOnly Property LastUpdateDate As DateTime
            Get
                ' The stored export date string is parsed and converted to local time on every
                ' read.
                Return ExportID.GetTimeFromString(LorviLinLink.StoredSourceInformation.Id.StrLastExportDate).ToLocalTime()
            End Get
        End Property

        ''' <summary>
        ''' Apart from NotUpdated and SuccessfullyUpdated, each value names the reason the link
        ''' could not be updated.
        ''' </summary>
        Public Enum UpdateStatus

            NotUpdated

            SuccessfullyUpdated

            NoSourcesIssue

            MultipleSourcesIssue

            OutdatedDataIssue

            SourceSheetIsProtected

            SourceWorkbookIsReadOnly

            SourceIsHidden

            SourceChartIsGrouped

        End Enum

        Public Sub New(ByVal lorvilinLink As ILorviLinLink,
                       ByVal nativeSlide As MsPowerPoint.Slide,
                       Optional ByVal potentialSourcesInfo As ReadOnlyCollection(Of SourceInfo) = Nothing)
            _LorviLinLink = lorvilinLink
            _NativeSlide = nativeSlide
            ' Nothing becomes an empty list, so PotentialSourcesInfo is never Nothing. An empty
            ' list means no source was found.
            _PotentialSourcesInfo = If(potentialSourcesInfo, (New List(Of SourceInfo)).AsReadOnly())
        End Sub

    End Class

End Namespace
