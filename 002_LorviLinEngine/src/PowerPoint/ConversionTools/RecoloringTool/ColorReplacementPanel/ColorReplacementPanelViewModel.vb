' A panel view model that replaces one picked color with another, either in the current PowerPoint
' selection or across every slide of the active presentation. The Loaded and UnLoaded commands
' attach and detach handlers for PowerPoint's selection events, and each event only raises a
' change notification for CanApply, so the bound view re-reads it. Apply asks the injected factory
' for a replacement action built from the first slide's master theme. It then hands that action to
' the selection or slides replacer according to the recoloring scope, and finally calls Track on
' the action. The scope is read from the settings object on every evaluation rather than cached,
' so a scope change takes effect on the next CanApply read or Apply.
Imports System.ComponentModel
Imports System.Windows.Input
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.VisualBasic.CompilerServices
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.ColorReplacement.ColorReplacers
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers
Imports LorviLin.Engine.Tools.Extensions.PptSelectionExtension
Imports LorviLin.Engine.Tools.Extensions.PptSlidesExtensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel
    Partial Public Class ColorReplacementPanelViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _selectionColorReplacer As ISelectionColorReplacer
        Private ReadOnly _slidesColorReplacer As ISlidesColorReplacer
        Private ReadOnly _replacerFactory As ITrackableColorReplacementActionFactory
        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application
        Private ReadOnly _recoloringSettings As IRecoloringSettings


        Public Sub New(selectionColorReplacer As ISelectionColorReplacer, slidesColorReplacer As ISlidesColorReplacer, replacerFactory As ITrackableColorReplacementActionFactory, title As String, sourceColorPickerViewModel As IColorPickerViewModel, destinationColorPickerViewModel As IColorPickerViewModel, application As Microsoft.Office.Interop.PowerPoint.Application, recoloringSettings As IRecoloringSettings)
            _selectionColorReplacer = selectionColorReplacer
            _slidesColorReplacer = slidesColorReplacer
            _replacerFactory = replacerFactory
            _application = application
            _recoloringSettings = recoloringSettings

            Me._Title = title
            Me._SourceColorPickerViewModel = sourceColorPickerViewModel
            Me._DestinationColorPickerViewModel = destinationColorPickerViewModel
        End Sub

        Public ReadOnly Property Title As String

        ''' <summary>
        ''' The handlers added on load must be removed on unload, or the PowerPoint Application
        ''' object keeps holding delegates to this view model after the panel is gone.
        ''' </summary>
        Public Property LoadedCommand As ICommand = New ActionCommand(AddressOf AddCanApplyHandlers, True, "ColorReplacementPanel loading")
        Public Property UnLoadedCommand As ICommand = New ActionCommand(AddressOf RemoveCanApplyHandlers, True, "ColorReplacementPanel loading")

        ''' <summary>
        ''' These two overloads exist only to match the event signatures: AddressOf picks the
        ''' Selection overload for WindowSelectionChange and the SlideRange overload for
        ''' SlideSelectionChanged, and both discard the argument.
        ''' </summary>
        Private Sub UpdateCanApply(sel As Selection)
            UpdateCanApply()
        End Sub

        Private Sub UpdateCanApply(sldRange As SlideRange)
            UpdateCanApply()
        End Sub

        Private Sub AddCanApplyHandlers()
            AddHandler _application.WindowSelectionChange, AddressOf UpdateCanApply
            AddHandler _application.SlideSelectionChanged, AddressOf UpdateCanApply
            ' Refreshes CanApply once at load time, since no selection event may fire before the
            ' user acts.
            UpdateCanApply()
        End Sub

        Private Sub RemoveCanApplyHandlers()
            RemoveHandler _application.WindowSelectionChange, AddressOf UpdateCanApply
            RemoveHandler _application.SlideSelectionChanged, AddressOf UpdateCanApply
        End Sub

        Private Sub UpdateCanApply()
            NotifyPropertiesChanged(NameOf(CanApply))
        End Sub

        Public ReadOnly Property CanApply As Boolean
            Get
                ' Both pickers must hold a color different from Color.Empty, and the current
                ' selection must suit the scope; any failing condition disables Apply.
                Return SourceColorPickerViewModel.PickedColor <> System.Drawing.Color.Empty AndAlso DestinationColorPickerViewModel.PickedColor <> System.Drawing.Color.Empty AndAlso SelectionIsCompatibleWithScope()
            End Get
        End Property

        Private Function SelectionIsCompatibleWithScope() As Boolean
            ' Only the Selection scope depends on what is selected: with WholePresentation scope
            ' and no slides selected this returns True, while with Selection scope it returns True
            ' only when the selection HasSlides.
            Return _application.ActiveWindow.Selection.HasSlides OrElse Not _recoloringSettings.Scope = RecoloringToolScope.Selection
        End Function

        Public Property ApplyCommand As ICommand = New ActionCommand(AddressOf Apply, True, "Color Replacement")

        Public ReadOnly Property SourceColorPickerViewModel As IColorPickerViewModel
        Public ReadOnly Property DestinationColorPickerViewModel As IColorPickerViewModel

        Private Sub Apply()
            ' The first slide is used only to reach its master theme for the theme colors; an
            ' empty presentation makes Apply return silently, with no replacement and no tracking.
            Dim firstSlide = _application.ActivePresentation.Slides.OfType(Of Slide)().FirstOrDefault()
            If IsNothing(firstSlide) Then Exit Sub
            Dim colorReplacementAction = _replacerFactory.BuildColorReplacementAction(firstSlide, SourceColorPickerViewModel.PickedColor, DestinationColorPickerViewModel.PickedColor)
            Select Case _recoloringSettings.Scope
                Case RecoloringToolScope.Selection
                    _selectionColorReplacer.Replace(_application.ActiveWindow.Selection, colorReplacementAction)
                Case RecoloringToolScope.WholePresentation
                    _slidesColorReplacer.Replace(_application.ActivePresentation.Slides.ToList(), colorReplacementAction)
                Case Else
                    ' A scope value outside the two handled cases raises
                    ' InvalidEnumArgumentException before anything is tracked.
                    Throw New InvalidEnumArgumentException(NameOf(_recoloringSettings.Scope), _recoloringSettings.Scope, GetType(RecoloringToolScope))
            End Select

            ' Track runs after the replacer has passed every item through the action, so the
            ' reported count covers this whole run.
            colorReplacementAction.Track()
        End Sub
    End Class
End Namespace
