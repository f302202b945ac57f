' View model for the colors tab of the conversion tools. It holds the color-replacement panels and
' the scope panel and supplies localized labels. Through IActivable it supplies the tab header and
' icon key, and it records a stats event each time the tab is activated.
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel
Imports LorviLin.Engine.Tools.LorviLinTheme

Namespace PowerPoint.ConversionTools.RecoloringTool
    Public Class RecoloringToolViewModel
        Inherits NotifyPropertyChangedBase
        Implements IActivable

        Public Sub New(colorReplacementPanels As IEnumerable(Of ColorReplacementPanelViewModel), scopePanelViewModel As ScopePanelViewModel)
            ' The panels are copied into a list once, so the source sequence is enumerated a
            ' single time and later changes to it are not seen.
            _ColorReplacementPanels = colorReplacementPanels.ToList()
            _ScopePanelViewModel = scopePanelViewModel
        End Sub

        Public ReadOnly Property ColorReplacementPanels As List(Of ColorReplacementPanelViewModel)

        Public ReadOnly Property ScopePanelViewModel As ScopePanelViewModel

        Public ReadOnly Property Replace As String
            Get
                Return Common.Language.Messages.PowerPoint.RecoloringTool.Replace
            End Get
        End Property

        Public ReadOnly Property Header As String Implements IActivable.Header
            Get
                Return Common.Language.Messages.PowerPoint.ConversionTools.ColorsHeaderText
            End Get
        End Property

        Public ReadOnly Property IconKey As String Implements IActivable.IconKey
            Get
                ' A key name only; the image itself is resolved by whatever consumes
                ' IActivable.IconKey.
                Return "RecoloringIcon"
            End Get
        End Property

        Public Sub OnActivation() Implements IActivable.OnActivation
            ' Fires on every activation, so switching to the tab repeatedly records one event per
            ' switch.
            Stats.Tracking.StatsTracker.TrackSingleAction(Stats.Tracking.LorviLinActions.PPTConversionToolsDisplayColorsTab)
        End Sub
    End Class
End Namespace
