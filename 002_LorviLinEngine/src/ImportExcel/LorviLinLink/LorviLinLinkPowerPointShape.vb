' Represents a link whose destination is a PowerPoint shape, with the shape held inside an
' ExportedShape stored in ExportedData. The slide, presentation, file name and page number are all
' read through the shape's parent chain. An update runs UpdateShape inside the animation and group
' preservers. It refreshes the shape from its Excel source, then swaps ExportedData to wrap the
' shape that came back. UpdateShapeFromSource takes one of two paths. Cell content is pasted as
' text into the existing shape. Any other export is pasted as a new shape that takes the old one's
' position, stacking order and width.
Imports System.Runtime.InteropServices
Imports LorviLin.Common
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.CrossAppMarshaling
Imports LorviLin.Engine.ExcelExport.ExportedData
Imports LorviLin.Engine.ImportExcel.ExportedData
Imports LorviLin.Engine.PowerPoint.ContextualMenu
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Stats.Tracking

Namespace ImportExcel.LorviLinLink
    Public Class LorviLinLinkPowerPointShape
        Inherits LorviLinLinkBaseShape

#Region "Fields & Props"

        ''' <summary>
        ''' The shape is read from ExportedData on every access, so once UpdateShape has replaced
        ''' ExportedData, this property and the members built on it point at the new shape.
        ''' </summary>
        Protected ReadOnly Property Shape As MsPowerPoint.Shape
            Get
                Return CType(ExportedData, ExportedShape).Shape
            End Get
        End Property

        Private ReadOnly Property ParentSlide As MsPowerPoint.Slide
            Get
                ' The cast throws if the shape's parent is not a Slide.
                Return CType(Shape.Parent, MsPowerPoint.Slide)
            End Get
        End Property

        Private ReadOnly Property Presentation As MsPowerPoint.Presentation
            Get
                Return ParentSlide.TryGetParentPresentation
            End Get
        End Property

#End Region

#Region "Ctor & Factory"

        Friend Sub New(shape As MsPowerPoint.Shape)
            ExportedData = New ExportedShape(shape)
            DestinationApplication = ExportDestination.Powerpoint
            ' Presentation is derived from Shape, which reads ExportedData, so ExportedData must
            ' be assigned before this line.
            ExportLastDestination = New PowerPointExportLastDestination(Presentation.FullName, shape.SlideId)
        End Sub

#End Region

#Region "Methods"

        Public Overrides Sub UpdateDataFromObject(source As ImportExcel.Source.IImportSource)
            Dim shapeToUpdate As MsPowerPoint.Shape = Shape
            ' The lambdas run with the animation handling outermost, the group handling inside it,
            ' and UpdateShape innermost. The inner lambda reads Shape again when it runs, not the
            ' captured shapeToUpdate.
            PowerPointAnimationPreserver.HandleAnimationDuringUpdate(shapeToUpdate, Function()
                                                                                        Return PowerPointGroupPreserver.HandleGroupStructureDuringUpdate(Shape, Function() UpdateShape(source))
                                                                                    End Function)
        End Sub

        Private Function UpdateShape(source As ImportExcel.Source.IImportSource) As MsPowerPoint.Shape
            Using tracker As New TimeTracker
                ' The stored NoResizeOnUpdate flag is negated here, so True in storage means the
                ' pasted shape keeps its pasted width.
                Dim updatedShape As MsPowerPoint.Shape = UpdateShapeFromSource(source, Shape, StoredSourceInformation.Id, StoredSourceInformation.PictureAppearance, Not StoredSourceInformation.NoResizeOnUpdate)
                ' At this point Shape still returns the old shape, because ExportedData has not
                ' yet been reassigned. The old COM reference and its wrapper are released before
                ' the new shape is wrapped.
                Marshal.ReleaseComObject(Me.Shape)
                CType(ExportedData, IExportedShape).Release()
                ExportedData = Nothing
                ExportedData = New ExportedShape(updatedShape)

                ' Add metadata
                Dim metadata As New UpdateMetadata(tracker.ElapsedTime, "Shape")
                ' The elapsed time was captured when the metadata was built, so it covers the
                ' copy, the paste and the release of the old wrapper.
                StatsTracker.TrackSingleAction(LorviLinActions.PPTItemUpdated, metadata)
                Return updatedShape
            End Using
        End Function

        ''' <summary>
        ''' This is a shared method, so it also works without a link instance. It returns the shape
        ''' that now holds the data: the existing shape on the text path, or a newly pasted shape
        ''' otherwise.
        ''' </summary>
        Public Shared Function UpdateShapeFromSource(ByRef source As ImportExcel.Source.IImportSource, shape As MsPowerPoint.Shape,
                                                     lastSourceId As ExportID, pictureAppearance As MsExcel.XlPictureAppearance,
                                                     resizeShapeOnUpdate As Boolean) As MsPowerPoint.Shape
            Dim excelApp As MsExcel.Application = source.Wb.Application
            Log.Info("calling GetExcelAddin")
            Dim addinFinder As LorviLinAddinFinder.IAddinFinder = NinjectHelpers.NinjectKernel.Get(Of LorviLinAddinFinder.IAddinFinder)()
            Dim excelAddin As IExcelMethods = addinFinder.GetExcelAddinWrapper(excelApp)

            If lastSourceId.ExportType = ExportTypes.CellContent Then
                Log.Info("TextExportType is CellContent")
                excelAddin.ExposedCopySourceToClipBoardAndRecordExport(source, True, pictureAppearance)

                ' After the copy has been recorded, the source's Uid2 is overwritten with the Uid2
                ' stored on the link.
                source.SourceInfo.Uid2 = lastSourceId.Uid2
                Log.Info("calling PasteTextInPpt")
                ' The cast throws if a CellContent export is not backed by a CellSource.
                Dim cellSource As ImportExcel.Source.CellSource = CType(source, ImportExcel.Source.CellSource)
                Return source.PasteTextInPpt(shape, cellSource.Text, pictureAppearance)
            Else
                Log.Info("TextExportType is not CellContent")
                ' Position and width are captured here, because the old shape is deleted before
                ' they are applied to the pasted shape.
                Dim top As Single = shape.Top
                Dim left As Single = shape.Left
                Dim width As Single = shape.Width
                excelAddin.ExposedCopySourceToClipBoardAndRecordExport(source, True, pictureAppearance)
                source.SourceInfo.Uid2 = lastSourceId.Uid2

                Log.Info("calling PasteInPptAndResize")
                Dim slide As MsPowerPoint.Slide = CType(shape.Parent, MsPowerPoint.Slide)
                Dim ratio As Double = excelAddin.ExposedGetExportResizeRatio(source.Application)
                ' The pasted width is the source width scaled by the add-in's ratio. For example,
                ' a ratio of 0.75 on a 400-point-wide source gives 300.
                Dim newWidths As Single = CType(ratio * source.Width, Single)

                Dim pastedShape As MsPowerPoint.Shape = source.PasteInPptAndResize(
                    slide,
                    newWidths,
                    ExcelLinkContextualMenu.SelectionContextBeforePasteBuilder.BuildSnapshotOf(shape),
                    pictureAppearance
                )

                Log.Info("Remove old shape and transfer properties")
                ' The pasted shape is sent back to just above the old shape while the old one
                ' still exists. For example, with the old shape at position 3, the pasted shape is
                ' moved to 4. When the old shape is deleted, it falls into position 3.
                pastedShape.SendBackwardUntil(shape.ZOrderPosition + 1)

                shape.Delete()
                With pastedShape
                    .Top = top
                    .Left = left

                    ' The aspect ratio is locked only while the width is set, so the height scales
                    ' with it. The caller's lock state is then put back.
                    If resizeShapeOnUpdate Then
                        Dim state As Microsoft.Office.Core.MsoTriState = .LockAspectRatio
                        .LockAspectRatio = True.ToMsoTriState
                        .Width = width
                        .LockAspectRatio = state
                    End If
                End With

                Return pastedShape
            End If
        End Function

        Public Overrides ReadOnly Property PageNumber As String
            Get
                ' SlideNumber is the number shown on the slide, returned as text.
                Return ParentSlide.SlideNumber.ToString
            End Get
        End Property

        Public Overrides ReadOnly Property FileName As String
            Get
                Return Presentation.FullName
            End Get
        End Property

        Public Overrides Sub DestroyLink()
            ' Clears the stored link information from the shape, so it is no longer read as a
            ' link.
            If Shape IsNot Nothing Then _
                LinkStoredInformation.RemoveAllLinkInformation(Shape)
        End Sub

        Public Overrides Property DestinationHasAutoSaveOn As Boolean
            Get
                ' Both the getter and the setter go through the presentation reached from the
                ' current shape.
                Return Presentation.SafeGetAutoSave
            End Get
            Set(ByVal value As Boolean)
                Presentation.SafeSetAutoSave(value)
            End Set
        End Property

#End Region

    End Class
End Namespace
