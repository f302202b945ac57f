' Applies the user's layout choices without touching conversion options. AdjustAndApply saves each
' source-to-target layout preference and reruns the conversion through InvokeWithEngine. It
' records a usage statistic when the stored default conversions report a newer update time. The
' constructor builds the target layout list and the preview loaders the caller displays.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.SlideConverter.Converters
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.SlideConverter.Models
Public Class LayoutAdjustmentsService
    Private ReadOnly _converterReRunner As ISlideConverterReRunner
    Private ReadOnly _layoutConversionPreferenceRepository As ILayoutConversionPreferenceRepository
    Public ReadOnly Property LayoutConversions As List(Of LayoutConversionModel)
    Public ReadOnly Property TargetLayouts As List(Of LayoutModel)
    Public ReadOnly Property DestinationPreviewLoader As LayoutsPreviewLoader
    Public ReadOnly Property SourcePreviewLoader As LayoutsPreviewLoader
    
    Public Sub New(presentation As Presentation, layoutConversions As List(Of LayoutConversionModel), layoutsPreviewLoader As LayoutsPreviewLoader, slideConverterReRunner As ISlideConverterReRunner, 
        layoutConversionPreferenceRepository As ILayoutConversionPreferenceRepository)
        MyBase.New
        ' Target layouts and destination previews are built as in DestinationPaneModel, so
        ' unresolved layouts leave Nothing entries in the preview list.
        Me._TargetLayouts = presentation.LayoutsList(True).Select(Function(layout As CustomLayout) New LayoutModel(layout)).ToList
        Me._DestinationPreviewLoader = CreatePreviewLoader(presentation, Me.TargetLayouts)
        Me._LayoutConversions = layoutConversions
        Me._SourcePreviewLoader = layoutsPreviewLoader
        Me._converterReRunner = slideConverterReRunner
        Me._layoutConversionPreferenceRepository = layoutConversionPreferenceRepository
    End Sub
    
    Public Sub AdjustAndApply()
        Dim powerpointEngineCheckList As PowerpointEngineCheckList = New PowerpointEngineCheckList(True, True)
        ' The snapshot is taken before any preference is written, so the comparison below detects
        ' an update made by this call's writes or the rerun.
        Dim oldLastUpdateDate As DateTime = MigrationOptions.GetInstance.DefaultLayoutConversions.LastUpdateDate
        ' Unlike DestinationPaneModel, preferences are saved outside InvokeWithEngine and no user
        ' settings are written.
        LayoutConversions.ForEach(Sub(layoutConversionModel As LayoutConversionModel) _layoutConversionPreferenceRepository.SetPreferedTargetLayoutFullName(layoutConversionModel.Source.FullName, layoutConversionModel.Target.FullName))
        Engine.PowerPoint.InvokeWithEngine(Sub() _converterReRunner.ReRun(), powerpointEngineCheckList, Nothing, "InvokeWithEngine", Nothing)
        ' Tracks the saved action only when LastUpdateDate moved later than the snapshot; if
        ' nothing advanced it, no statistic is recorded.
        If (MigrationOptions.GetInstance.DefaultLayoutConversions.LastUpdateDate > oldLastUpdateDate) Then Stats.Tracking.StatsTracker.TrackSingleAction(Stats.Tracking.LorviLinActions.LayoutSpecificMigrationOptionsSaved)
        Engine.Instance.DoEvents(True)
    End Sub
    
    Private Shared Function CreatePreviewLoader(presentation As Presentation, layouts As List(Of LayoutModel)) As LayoutsPreviewLoader
        Return New LayoutsPreviewLoader(presentation, layouts.Select(Function(layout As LayoutModel) layout.FindCustomLayoutOrNothing(presentation)).ToList)
    End Function
End Class
End Namespace
