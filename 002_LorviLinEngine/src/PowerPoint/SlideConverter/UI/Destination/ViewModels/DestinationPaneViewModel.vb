' Builds the destination pane's view model from a DestinationPaneModel. It holds four option
' toggles bound to the model's option objects and a command that re-runs the migration on the
' engine's main thread. It also holds one conversion entry per model conversion, and every entry
' offers the same list of target layouts. Previews are requested from the model's loaders by full
' name while the entries are built. LoadLayoutPreviews later calls Load on both loaders, and the
' view does this once the control has loaded. A shared collapse callback keeps at most one entry
' expanded.
Imports System.Threading
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models
Imports LorviLin.Engine.Tools.UI.WPF.AsyncTask
Imports LorviLin.Engine.Tools.UI.WPF.Layout
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.SlideConverter.UI.Destination.ViewModels
    Public Class DestinationPaneViewModel
        Public ReadOnly Property ReRunMigrationCommand As ActionCommand

        Public ReadOnly Property ReRunTaskMonitor As ResetableTaskMonitor(Of Boolean)
        Public ReadOnly Property Options As List(Of OptionViewModel)
        Public ReadOnly Property LayoutConversions As List(Of LayoutConversionViewModel)

        Private ReadOnly _model As DestinationPaneModel

        Public Sub New(model As DestinationPaneModel)
            _model = model
            _Options = BuildOptionViewModels()
            ' The task body runs ReRunMigration on the main thread dispatcher through the
            ' synchronous Invoke, so the task ends only when the re-run has finished there.
            ' CancellationToken.None means it cannot be cancelled.
            _ReRunTaskMonitor = TaskMonitorFactory.BuildResetable(Sub() Engine.Instance.MainThreadDispatcher.Invoke(AddressOf _model.ReRunMigration), Nothing, Nothing, Nothing, CancellationToken.None)
            ' The command belongs to the monitor, so the monitor must be created first.
            _ReRunMigrationCommand = ReRunTaskMonitor.Command
            ' This is built last. CollapseAllConversions reads LayoutConversions, which is
            ' assigned only here.
            _LayoutConversions = CreateLayoutConversionViewModel()
        End Sub

        Private Function BuildOptionViewModels() As List(Of OptionViewModel)
            Dim convertThemeColors As New OptionViewModel(Messages.PowerPoint.SlideConverter.Names.ConvertThemeColors,
                                                          Messages.PowerPoint.SlideConverter.Descriptions.ConvertThemeColors,
                                                          _model.ConvertThemeColors)

            Dim resetFooters As New OptionViewModel(Messages.PowerPoint.SlideConverter.Names.ResetFooters,
                                                    Messages.PowerPoint.SlideConverter.Descriptions.ResetFooters,
                                                    _model.ResetFooters)

            Dim convertFonts As New OptionViewModel(Messages.PowerPoint.SlideConverter.Names.ConvertFonts,
                                                    Messages.PowerPoint.SlideConverter.Descriptions.ConvertFonts,
                                                    _model.ConvertFonts)

            ' The same value, 0.6, fills both format placeholders of the description text.
            Dim description As String = String.Format(Messages.PowerPoint.SlideConverter.Descriptions.AutoFillPlaceHolders,
                                                      0.6,
                                                      0.6)
            Dim autoFillPlaceHolders As New OptionViewModel(Messages.PowerPoint.SlideConverter.Names.AutoFillPlaceHolders,
                                                            description,
                                                            _model.AutoFillPlaceholders)

            ' The order of this list is the order of the Options property.
            Return New List(Of OptionViewModel) From {
                convertThemeColors,
                resetFooters,
                convertFonts,
                autoFillPlaceHolders
            }
        End Function

        Private Function CreateLayoutConversionViewModel() As List(Of LayoutConversionViewModel)
            ' One LayoutViewModel is created per target layout and shared by every conversion
            ' entry. All entries therefore pick from the same instances, which
            ' LayoutConversionViewModel.Target relies on when it matches with Single by full name.
            Dim availableLayouts As List(Of LayoutViewModel) =
                    _model.TargetLayouts.Select(Function(layout) New LayoutViewModel(layout, _model.DestinationPreviewLoader(layout.FullName))).ToList()

            Return (_model.LayoutConversions.Select(Function(layoutConversion)
                                                        ' The source preview is looked up by the source
                                                        ' layout's full name, just as target previews are
                                                        ' looked up by the target's full name.
                                                        Dim layoutPreview As SlideConverter.Tools.LayoutPreview = _model.SourcePreviewLoader(layoutConversion.Source.FullName)
                                                        Dim source As LayoutViewModel = New LayoutViewModel(layoutConversion.Source, layoutPreview)
                                                        Return New LayoutConversionViewModel(layoutConversion, source, availableLayouts, AddressOf CollapseAllConversions)
                                                    End Function)).ToList()
        End Function

        ''' <summary>
        ''' Each entry calls this when it is about to expand. It collapses every entry, including
        ''' the caller, and the caller's setter then sets its own flag to True.
        ''' </summary>
        Private Sub CollapseAllConversions()
            LayoutConversions.ForEach(Sub(conversionViewModel) conversionViewModel.IsExpanded = False)
        End Sub

        ''' <summary>
        ''' This runs the destination loader first and then the source loader, on the same loaders
        ''' used while the entries were built.
        ''' </summary>
        Public Sub LoadLayoutPreviews()
            _model.DestinationPreviewLoader.Load()
            _model.SourcePreviewLoader.Load()
        End Sub
    End Class
End Namespace
