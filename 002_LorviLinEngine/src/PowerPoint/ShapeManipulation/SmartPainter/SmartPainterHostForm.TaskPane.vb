Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.SmartPainter.Highlight
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.SmartPainter.Navigation
Imports LorviLin.Engine.Tools.TaskPaneWrapper

Namespace PowerPoint.ShapeManipulation.SmartPainter
    Partial Public Class SmartPainterHostForm
        ''' <summary>
        ''' Builds, once, the painter, its view model and pane, the task pane that shows them, and
        ''' the handlers that follow PowerPoint while the pane is visible.
        ''' </summary>
        Private Shared Sub InitializeTaskPaneWrapper(application As Application, customPanes As Microsoft.Office.Tools.CustomTaskPaneCollection)
            _smartPainter = New SmartPainter()
            Dim navigator As New PowerPointNavigator(application)
            _viewModel = New SmartPainterPaneViewModel(application, _smartPainter, navigator, New ShapeHighlighter(application, navigator))
            _selectionChangeHandler = AddressOf SelectionChanged
            _slideShowBeginHandler = AddressOf OnSlideShowBegin
            _instance = New SmartPainterHostForm()
            _instance.WPFHost.Child = New SmartPainterPane(_viewModel)
            _customTaskPaneCollectionWrapper = New CustomTaskPaneCollectionWrapper(application, customPanes, _instance, Global.LorviLin.Common.Language.Messages.PowerPoint.ShapeManipulation.SmartPainter.PaneTitle)
            _customTaskPaneCollectionWrapper.SetDpiIndependentWidth(PaneWidth)
            AddHandler _customTaskPaneCollectionWrapper.VisibilityChanged, Sub(visible) PaneVisibilityChanged()
        End Sub
    End Class
End Namespace
