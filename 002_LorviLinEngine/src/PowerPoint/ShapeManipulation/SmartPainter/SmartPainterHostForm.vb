' Shows a single shared task pane and wires it to PowerPoint events while it is visible. ShowPane
' initializes the wrapper on its first call, makes the pane visible and offers the current
' selection as the reference shape. PaneVisibilityChanged attaches the selection-change and
' slide-show handlers when the pane becomes visible and detaches them when it is hidden. Each
' selection change then either paints onto the new selection or adopts it as the reference. All
' state is Shared, so every caller works with the same wrapper and view model.
Imports System.Reflection
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.TaskPaneWrapper
Imports LorviLin.Engine.Tools.UI

Namespace PowerPoint.ShapeManipulation.SmartPainter

    <Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
    Partial Public Class SmartPainterHostForm
        Inherits WPFHostForm
        Implements IPaneHost

        Public Sub New()
        End Sub

        Private Const PaneWidth As Integer = 430

        Private Shared _instance As SmartPainterHostForm

        Public ReadOnly Property CurrentPane As UserControl Implements IPaneHost.CurrentPane
            Get
                ' The null-conditional yields Nothing when the active window has no pane, instead
                ' of throwing.
                Return _customTaskPaneCollectionWrapper.ActiveWindowPane?.Control
            End Get
        End Property

        ''' <summary>
        ''' This stays Nothing until the first ShowPane call, which uses that to decide whether to
        ''' initialize.
        ''' </summary>
        Private Shared WithEvents _customTaskPaneCollectionWrapper As CustomTaskPaneCollectionWrapper
        Private Shared _viewModel As SmartPainterPaneViewModel
        Private Shared _selectionChangeHandler As EApplication_WindowSelectionChangeEventHandler
        Private Shared _slideShowBeginHandler As EApplication_SlideShowBeginEventHandler
        Private Shared _smartPainter As SmartPainter

        Public Shared Function ShowPane(application As Application, customPanes As Microsoft.Office.Tools.CustomTaskPaneCollection) As CustomTaskPaneCollectionWrapper
            If _customTaskPaneCollectionWrapper Is Nothing Then InitializeTaskPaneWrapper(application, customPanes)

            _customTaskPaneCollectionWrapper.Visible = True
            ' With no active window, Nothing is passed, and TrySetReferenceShape returns early on
            ' it.
            _viewModel.TrySetReferenceShape(application.ActiveWindow?.Selection)
            Return _customTaskPaneCollectionWrapper
        End Function

        ''' <summary>
        ''' Handlers exist only while the pane is visible, so a hidden pane never reacts to
        ''' selections or slide shows; AddHandlers and RemoveHandlers must stay paired to avoid
        ''' double subscription.
        ''' </summary>
        Private Shared Sub PaneVisibilityChanged()
            If _customTaskPaneCollectionWrapper.Visible Then
                AddHandlers()
            Else
                RemoveHandlers()
            End If
        End Sub

        Private Shared Sub AddHandlers()
            AddHandler Engine.PowerPoint.Application.WindowSelectionChange, _selectionChangeHandler

            AddHandler Engine.PowerPoint.Application.SlideShowBegin, _slideShowBeginHandler
        End Sub

        Private Shared Sub RemoveHandlers()
            RemoveHandler Engine.PowerPoint.Application.WindowSelectionChange, _selectionChangeHandler

            RemoveHandler Engine.PowerPoint.Application.SlideShowBegin, _slideShowBeginHandler
        End Sub

        ''' <summary>
        ''' The new undo entry lets each automatic apply be undone on its own. A selection made
        ''' while a reference exists is painted and its sizes are refreshed. Without a reference,
        ''' the selection becomes the candidate reference instead.
        ''' </summary>
        Private Shared Sub SelectionChanged(sel As Selection)
            Engine.PowerPoint.Application.StartNewUndoEntry()

            If _viewModel.HasReferenceShape Then
                _viewModel.NotifySizePropertiesChanged()
                Engine.PowerPoint.TryApplySmartPainter(sel)
            Else
                _viewModel.TrySetReferenceShape(sel)
            End If
        End Sub

        ''' <summary>
        ''' Hiding the pane also detaches the handlers through the visibility change, and the
        ''' current width is stored for later.
        ''' </summary>
        Private Shared Sub OnSlideShowBegin(unused As SlideShowWindow)
            _customTaskPaneCollectionWrapper.Visible = False
            _customTaskPaneCollectionWrapper.StoreCurrentPaneWidth()
        End Sub

        Friend Shared Sub ApplyToSelection(selection As Selection)
            _viewModel.ApplyToSelection(selection)
        End Sub

        Public Shared Sub ResetReferenceShape()
            _smartPainter.ResetReferenceShape()
        End Sub

    End Class

End Namespace
