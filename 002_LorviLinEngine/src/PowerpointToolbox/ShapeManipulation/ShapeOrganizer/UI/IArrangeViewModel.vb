' View model for arranging shapes. It exposes a selection change listener, and computes every
' solution for a shape list and applies a default one, optionally within a given container size
' and position. Its flags and callbacks steer refresh, size selection, quitting, closing of the
' target presentation and stat tracking.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.ShapeSnapshot
Imports LorviLin.Stats.Tracking

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
    Public Interface IArrangeViewModel
        ReadOnly Property SelectionChangeListener As SelectionChangeListener
        Property ReloadSelectionOnRefresh As Boolean
        Property ApplyDefaultOnRefreshSolutions As Boolean
        Property IgnoreBoundingBox As Boolean
        Property QuitArrange As Action
        Property StatWhenApplyingSolution As LorviLinActions
        Property OnTargetPresentationWasClosed As Action
        Property CanSelectSize As Boolean
        Property ArrangeInSelectedShape As Boolean

        Sub ComputeAllSolutionsAndApplyDefaultOne(shapes As List(Of Shape), Optional targetContainerSizeAndPosition As ShapeSizeAndPosition = Nothing)
        Sub TriggerAutoRefresh()
        Sub Reset()
        Sub AddHandlers()
        Sub RemoveHandlers()
    End Interface
End Namespace
