' Backs a PowerPoint colors toolbar pane. It exposes theme colors, their variations and colors
' taken from the presentation as swatches, plus commands that apply, reapply, remove or eyedrop
' fill, outline and font colors. Each swatch is a ColorViewModel wired to Fill, Outline and
' ChangeFontColor. These forward to one of three appliers and then raise a change notification for
' the matching last-used property, which is read straight from that applier. Custom colors load
' asynchronously after construction, and docking goes through ColorsToolbarHostForm, whose
' reported position decides which dock buttons show.
Imports System.Windows.Input
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.ColorReplacement.ColorApplier
Imports LorviLin.Engine.PowerPoint.ColorsToolbar.ColorsAppliers
Imports LorviLin.Engine.PowerPoint.ColorsToolbar.Replacers
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.ColorProviders
Imports LorviLin.Engine.PowerPoint.Helpers.OpenXml
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports Microsoft.Office.Core
Imports PowerPointA = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.NinjectHelpers

Namespace PowerPoint.ColorsToolbar
Public Class ColorsToolbarViewModel
    Inherits NotifyPropertyChangedBase

    ''' <summary>
    ''' Source of the theme colors. ThemeColors and GetVariations both query it again on every read,
    ''' so its contents can change between reads.
    ''' </summary>
    Private ReadOnly _themeColorsProvider As IThemeColorsProvider
    ''' <summary>
    ''' Each applier keeps its own last color. That lets fill, outline and font each remember a
    ''' separate last-used color.
    ''' </summary>
    Private ReadOnly _fillApplier As ColorsAppliers.IColorApplier
    Private ReadOnly _outlineApplier As ColorsAppliers.IColorApplier
    Private ReadOnly _fontApplier As ColorsAppliers.IColorApplier
    Private ReadOnly _activePresentation As PowerPointA.Presentation

    ''' <summary>
    ''' Has no backing field or change event of its own. Fill raises the notification after the
    ''' applier records the new color.
    ''' </summary>
    Public ReadOnly Property LastUsedFillColor As Color?
        Get
            Return _fillApplier.LastColor
        End Get
    End Property

    Public ReadOnly Property LastUsedOutlineColor As Color?
        Get
            Return _outlineApplier.LastColor
        End Get
    End Property

    Public ReadOnly Property LastUsedFontColor As Color?
        Get
            Return _fontApplier.LastColor
        End Get
    End Property

    ''' <summary>
    ''' These are instance initializers, so the commands exist before the constructor body runs.
    ''' They bind to methods that use the appliers, which the constructor assigns afterwards.
    ''' </summary>
    Public ReadOnly Property FillWithLastUsedColorCommand As ICommand = New ActionCommand(AddressOf FillWithLastUsedColor, True, "FillWithLastUsedColorCommand")
    Public ReadOnly Property OutlineWithLastUsedColorCommand As ICommand = New ActionCommand(AddressOf OutlineWithLastUsedColor, True, "OutlineWithLastUsedColorCommand")
    Public ReadOnly Property ChangeFontColorWithLastUsedColorCommand As ICommand = New ActionCommand(AddressOf ChangeFontColorWithLastUsedColor, True, "ChangeFontColorWithLastUsedColorCommand")

    Public ReadOnly Property RemoveFillCommand As ICommand = New ActionCommand(AddressOf RemoveFill, True, "RemoveFillCommand")
    Public ReadOnly Property RemoveOutlineCommand As ICommand = New ActionCommand(AddressOf RemoveOutline, True, "RemoveOutlineCommand")
    Public ReadOnly Property RemoveFontColorCommand As ICommand = New ActionCommand(AddressOf RemoveFontColor, True, "RemoveFontColorCommand")

    Public ReadOnly Property EyeDropperFillCommand As ICommand = New ActionCommand(AddressOf EyeDropFill, True, "EyeDropperFillCommand")
    Public ReadOnly Property EyeDropperOutlineCommand As ICommand = New ActionCommand(AddressOf EyeDropOutline, True, "EyeDropperOutlineCommand")
    Public ReadOnly Property EyeDropperFontCommand As ICommand = New ActionCommand(AddressOf EyeDropFont, True, "EyeDropperFontCommand")

    Public ReadOnly Property UndockCommand As ICommand = New ActionCommand(AddressOf Undock, True, "UndockCommand")
    Public ReadOnly Property DockRightCommand As ICommand = New ActionCommand(Sub() Dock(MsoCTPDockPosition.msoCTPDockPositionRight), True, "DockRightCommand")
    Public ReadOnly Property DockLeftCommand As ICommand = New ActionCommand(Sub() Dock(MsoCTPDockPosition.msoCTPDockPositionLeft), True, "DockLeftCommand")

    Public ReadOnly Property ShowOrHideVariationsCommand As ICommand = New ActionCommand(AddressOf ToggleVariationsVisibility, True, "ShowOrHideVariationsCommand")

    Public ReadOnly Property ThemeColors As List(Of ColorViewModel)
        Get
            ' Builds new view models on every read instead of caching them. Each binding refresh
            ' therefore reflects the provider's current theme.
            Return _themeColorsProvider.GetThemeColors().Select(Function(c)
                                                                    Return New ColorViewModel(c, AddressOf Fill, AddressOf Outline, AddressOf ChangeFontColor, False)
                                                                End Function).ToList()
        End Get
    End Property

    ''' <summary>
    ''' Delegates to the iterator and materializes it with ToList, so one read runs both passes of
    ''' GetVariations in full.
    ''' </summary>
    Public ReadOnly Property VariationsColors As List(Of ColorViewModel)
        Get
            Return GetVariations().ToList()
        End Get
    End Property

    Private _customColors As List(Of ColorViewModel)
    ''' <summary>
    ''' Stays Nothing until GetCustomColorsAsync finishes. The private setter raises the change
    ''' notification that tells the bound view the list has arrived.
    ''' </summary>
    Public Property CustomColors As List(Of ColorViewModel)
        Get
            Return _customColors
        End Get
        Private Set(value As List(Of ColorViewModel))
            _customColors = value
            NotifyPropertyChanged(NameOf(CustomColors))
        End Set
    End Property

    Private _showOrHideVariationsText As String = Messages.Instance.ColorsPane.MoreColors
    Public Property ShowOrHideVariationsText As String
        Get
            Return _showOrHideVariationsText
        End Get
        Private Set(value As String)
            ' Returning early on an equal value prevents change notifications when the text has
            ' not changed.
            If value = _showOrHideVariationsText Then Return
            _showOrHideVariationsText = value

            NotifyPropertyChanged(NameOf(ShowOrHideVariationsText))
        End Set
    End Property

    Private _areVariationsVisible As Boolean = False
    Public Property AreVariationsVisible As Boolean
        Get
            Return _areVariationsVisible
        End Get
        Set(value As Boolean)
            ' The guard keeps a repeated assignment from rewriting the label and notifying again.
            If value = _areVariationsVisible Then Return
            _areVariationsVisible = value

            ' The button label is swapped before AreVariationsVisible itself is announced.
            ' Bindings on either property then see a consistent pair.
            If AreVariationsVisible Then
                ShowOrHideVariationsText = Messages.Instance.ColorsPane.LessColors
            Else
                ShowOrHideVariationsText = Messages.Instance.ColorsPane.MoreColors
            End If

            NotifyPropertyChanged(NameOf(AreVariationsVisible))
        End Set
    End Property

    ''' <summary>
    ''' Computed from the host form on each read. Dock raises the notification so the view re-reads
    ''' it after the pane moves.
    ''' </summary>
    Public ReadOnly Property ShowPaneDockLeftButton As Boolean
        Get
            Dim paneDockPosition = ColorsToolbarHostForm.GetPaneDockPosition()
            Return paneDockPosition <> MsoCTPDockPosition.msoCTPDockPositionLeft
        End Get
    End Property

    Public ReadOnly Property ShowPaneDockRightButton As Boolean
        Get
            Dim paneDockPosition = ColorsToolbarHostForm.GetPaneDockPosition()
            Return paneDockPosition <> MsoCTPDockPosition.msoCTPDockPositionRight
        End Get
    End Property

    Public Sub New(themeColorsProvider As IThemeColorsProvider, presentation As PowerPointA.Presentation)
        _themeColorsProvider = themeColorsProvider
        ' ThemeColors must be readable here, so the provider field has to be assigned first. The
        ' first theme color becomes the starting color for all three appliers.
        Dim defaultFillColor = ThemeColors.FirstOrDefault()
        Dim colorReplacer = NinjectKernel.Get(Of IColorToolbarReplacer)()
        Dim factory = New ColorApplierFactory()
        _fillApplier = New FillApplier(Engine.PowerPoint.Application, defaultFillColor.Color, colorReplacer, factory)
        _outlineApplier = New OutlineApplier(Engine.PowerPoint.Application, defaultFillColor.Color, colorReplacer, factory)
        _fontApplier = New FontApplier(Engine.PowerPoint.Application, defaultFillColor.Color)
        _activePresentation = presentation

        ' Started without awaiting, so the constructor returns before custom colors are loaded.
        ' The result reaches the view later through the CustomColors setter.
        GetCustomColorsAsync().FireAndForget(Nothing)
    End Sub

    Private Sub ToggleVariationsVisibility()
        AreVariationsVisible = Not AreVariationsVisible
    End Sub

    Private Sub Fill(color As Color)
        _fillApplier.Apply(color)

        NotifyPropertyChanged(NameOf(LastUsedFillColor))
    End Sub

    Private Sub RemoveFill()
        _fillApplier.Remove()
    End Sub

    Private Sub FillWithLastUsedColor()
        ' Does nothing when no fill color has been recorded yet.
        If LastUsedFillColor.HasValue Then _fillApplier.Apply(LastUsedFillColor.Value)
    End Sub

    Private Shared Sub EyeDropFill()
        Try
            ' Runs PowerPoint's built-in eyedropper through its command ID. Any exception from the
            ' call, whatever its cause, is reported to the user as a no-shapes-selected message.
            Engine.PowerPoint.Application.CommandBars.ExecuteMso("EyedropperFill")
        Catch
            Throw New ErrorMessageException(Messages.Instance.ColorsPane.NoShapesSelected)
        End Try
    End Sub

    Private Sub Outline(color As Color)
        _outlineApplier.Apply(color)

        NotifyPropertyChanged(NameOf(LastUsedOutlineColor))
    End Sub

    Private Sub RemoveOutline()
        _outlineApplier.Remove()
    End Sub

    Private Sub OutlineWithLastUsedColor()
        If LastUsedFillColor.HasValue Then _outlineApplier.Apply(LastUsedOutlineColor.Value)
    End Sub

    Private Shared Sub EyeDropOutline()
        Try
            Engine.PowerPoint.Application.CommandBars.ExecuteMso("EyedropperOutline")
        Catch
            Throw New ErrorMessageException(Messages.Instance.ColorsPane.NoShapesSelected)
        End Try
    End Sub

    Private Sub RemoveFontColor()
        _fontApplier.Remove()
    End Sub

    Private Sub ChangeFontColor(color As Color)
        _fontApplier.Apply(color)

        NotifyPropertyChanged(NameOf(LastUsedFontColor))
    End Sub

    Private Sub ChangeFontColorWithLastUsedColor()
        If LastUsedFontColor.HasValue Then _fontApplier.Apply(LastUsedFontColor.Value)
    End Sub

    Private Shared Sub EyeDropFont()
        Try
            ' The text eyedropper is mapped to the no-text-selected message rather than the shape
            ' message used by the fill and outline eyedroppers.
            Engine.PowerPoint.Application.CommandBars.ExecuteMso("EyedropperFillText")
        Catch
            Throw New ErrorMessageException(Messages.Instance.ColorsPane.NoTextSelected)
        End Try
    End Sub

    Private Shared Sub Undock()
        ' Shared because it only acts on the host form. It closes the docked pane and shows the
        ' toolbar in its own window.
        ColorsToolbarHostForm.ClosePaneAndShowWindow()
    End Sub

    Private Sub Dock(position As MsoCTPDockPosition)
        ' Passes this same view model to the pane, so its state carries over. Both button
        ' visibilities are then re-announced, because either one may flip after the move.
        ColorsToolbarHostForm.ShowPane(Me, position)
        NotifyPropertyChanged(NameOf(ShowPaneDockLeftButton))
        NotifyPropertyChanged(NameOf(ShowPaneDockRightButton))
    End Sub

    Private Async Function GetCustomColorsAsync() As Task
        ' A new provider is built per call from the presentation given to the constructor.
        Dim colorsProvider = New PresentationColorsProvider(_activePresentation, New OpenXmlClipboardRetriever())
        Dim colors = Await colorsProvider.GetCustomColorsAsync()
        CustomColors = colors.Select(Function(c)
                                         Return New ColorViewModel(c, AddressOf Fill, AddressOf Outline, AddressOf ChangeFontColor, False)
                                     End Function).ToList()
    End Function

    ''' <summary>
    ''' Produces every theme color first, then, for each theme color, the variations from
    ''' ColorVariator. Within each variation group only the first item is created with the last
    ''' argument True. For example, two theme colors with three variations each yield 2 + 6 = 8
    ''' items, and the flag is True only at the 3rd and 6th.
    ''' </summary>
    Private Iterator Function GetVariations() As IEnumerable(Of ColorViewModel)
        For Each c In _themeColorsProvider.GetThemeColors()
            Yield New ColorViewModel(c, AddressOf Fill, AddressOf Outline, AddressOf ChangeFontColor, False)
        Next

        For Each c In _themeColorsProvider.GetThemeColors()
            Dim variations = ColorVariator.GetVariationsOf(c).ToList()
            ' Theme colors that have no variations add nothing to the second pass. Because of this
            ' check, variations(0) never runs on an empty list.
            If Not variations.Any() Then Continue For
            Yield New ColorViewModel(variations(0), AddressOf Fill, AddressOf Outline, AddressOf ChangeFontColor, True)

            For Each variation In variations.Skip(1)
                Yield New ColorViewModel(variation, AddressOf Fill, AddressOf Outline, AddressOf ChangeFontColor, False)
            Next
        Next
    End Function

End Class
End Namespace
