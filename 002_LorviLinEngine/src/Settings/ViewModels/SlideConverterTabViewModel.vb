' Turns the stored slide converter options into three toggle view models and writes them back as a
' new SlideConverterOptions whenever a toggle is set. Each SlideConverterOptionViewModel holds its
' own selected state and a callback. Setting Selected runs SaveOptions on the tab view model,
' which reads all three toggles and keeps AutoFillPlaceHolders from the stored options. It then
' records a statistics event and replaces UserSettings.Instance.SlideConverterOptions. The
' statistics step must run before that replacement, because it finds the changed option by
' comparing the stored options with the new ones.
Imports System.Diagnostics.CodeAnalysis
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.PowerPoint.SlideConverter
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations
Imports LorviLin.Stats.Tracking

Namespace Settings.ViewModels

    Public Class SlideConverterOptionViewModel

        Private _selected As Boolean
        Private ReadOnly _onApplyCallBack As Action

        Public Sub New(name As String, description As String, selected As Boolean, onApplyCallBack As Action)
            ' Assigns the backing field directly, so building the option does not invoke the
            ' callback; only later sets through Selected do.
            _selected = selected
            _onApplyCallBack = onApplyCallBack
            Me.Name = name
            Me.Description = description
        End Sub

        Public Property Selected As Boolean
            Get
                Return _selected
            End Get
            Set(value As Boolean)
                _selected = value
                ' The callback runs on every set, even when the value is unchanged.
                _onApplyCallBack.Invoke()
            End Set
        End Property

        Public ReadOnly Property Name As String
        Public ReadOnly Property Description As String
    End Class

    Public Class SlideConverterTabViewModel

        Private _convertFonts As SlideConverterOptionViewModel
        Private _convertThemeColors As SlideConverterOptionViewModel
        Private _resetFooters As SlideConverterOptionViewModel

        Public Sub New()
            ' The three option fields are set inside BuildOptionViewModels, so SaveOptions can
            ' read them by the time any toggle fires.
            Options = BuildOptionViewModels()
        End Sub

        <SuppressMessage("SonarLint", "S1104",
                         Justification:="Need to expose this option to front-end to bind with xaml")>
        Public ReadOnly Property Options As List(Of SlideConverterOptionViewModel)

        Private Function BuildOptionViewModels() As List(Of SlideConverterOptionViewModel)
            ' Each toggle starts from the stored options, read once here.
            Dim slideConverterOptions As SlideConverterOptions = UserSettings.Instance.SlideConverterOptions
            _convertThemeColors = New SlideConverterOptionViewModel(
                Messages.PowerPoint.SlideConverter.Names.ConvertThemeColors,
                Messages.PowerPoint.SlideConverter.Descriptions.ConvertThemeColors,
                slideConverterOptions.ConvertThemeColors, AddressOf SaveOptions)

            _resetFooters = New SlideConverterOptionViewModel(
                Messages.PowerPoint.SlideConverter.Names.ResetFooters,
                Messages.PowerPoint.SlideConverter.Descriptions.ResetFooters,
                slideConverterOptions.ResetFooters, AddressOf SaveOptions)

            _convertFonts = New SlideConverterOptionViewModel(
                Messages.PowerPoint.SlideConverter.Names.ConvertFonts,
                Messages.PowerPoint.SlideConverter.Descriptions.ConvertFonts,
                slideConverterOptions.ConvertFont, AddressOf SaveOptions)

            ' The list order (theme colors, fonts, footers) differs from the creation order and is
            ' the order exposed through Options.
            Return New List(Of SlideConverterOptionViewModel) From {_convertThemeColors, _convertFonts, _resetFooters}
        End Function

        Private Sub SaveOptions()
            ' Arguments are positional: theme colors, reset footers, auto-fill placeholders,
            ' fonts. AutoFillPlaceHolders has no toggle on this tab, so the stored value is copied
            ' through unchanged.
            Dim updatedOptions As SlideConverterOptions = New SlideConverterOptions(_convertThemeColors.Selected, _
                                                                               _resetFooters.Selected, UserSettings.Instance.SlideConverterOptions.AutoFillPlaceHolders, _
                                                                               _convertFonts.Selected)

            TrackStats(updatedOptions)

            ' Replaces the whole options object rather than mutating it, and does so only after
            ' TrackStats has compared against the old one.
            UserSettings.Instance.SlideConverterOptions = updatedOptions
        End Sub


        ''' <summary>
        ''' Tracks the stats on updated options
        ''' </summary>
        ''' <param name="slideConverterOptions">The updated options</param>
        Private Shared Sub TrackStats(slideConverterOptions As SlideConverterOptions)
            ' UserSettings.Instance.SlideConverterOptions still holds the previous options here,
            ' since SaveOptions assigns the new ones afterwards.
            Dim updatedOptionAndValue As (name As String, value As Boolean) = GetUpdatedOptions(UserSettings.Instance.SlideConverterOptions, slideConverterOptions)
            Dim slideConverterOptionChangeMetadata = New SlideConverterOptionChangeMetadata(updatedOptionAndValue.name, updatedOptionAndValue.value)

            StatsTracker.TrackSingleAction(LorviLinActions.PPTSlideConverterOptionChange, slideConverterOptionChangeMetadata)
        End Sub

        ''' <summary>
        ''' Get the source options and updatable options and returns the name of the options which has been changed
        ''' </summary>
        ''' <param name="sourceOptions">The options that user currently use</param>
        ''' <param name="updatableOptions">The target options to be used in the future</param>
        ''' <returns>A tuples of the updated options and the corresponding value</returns>
        Private Shared Function GetUpdatedOptions(sourceOptions As SlideConverterOptions, updatableOptions As SlideConverterOptions) As (name As String, value As Boolean)
            ' Options are checked in a fixed order and only the first difference is reported: if
            ' ConvertFont and ResetFooters both differ, only ConvertFont is returned, with its new
            ' value.
            If sourceOptions.AutoFillPlaceHolders <> updatableOptions.AutoFillPlaceHolders Then
                Return (NameOf(SlideConverterOptions.AutoFillPlaceHolders), updatableOptions.AutoFillPlaceHolders)
            ElseIf sourceOptions.ConvertFont <> updatableOptions.ConvertFont Then
                Return (NameOf(SlideConverterOptions.ConvertFont), updatableOptions.ConvertFont)
            ElseIf sourceOptions.ConvertThemeColors <> updatableOptions.ConvertThemeColors Then
                Return (NameOf(SlideConverterOptions.ConvertThemeColors), updatableOptions.ConvertThemeColors)
            ElseIf sourceOptions.ResetFooters <> updatableOptions.ResetFooters Then
                Return (NameOf(SlideConverterOptions.ResetFooters), updatableOptions.ResetFooters)
            End If
            ' When nothing differs, as when a toggle is set to its current value, the name is
            ' Nothing and the value False, and TrackStats still records the action with that
            ' metadata.
            Return (Nothing, False)
        End Function
    End Class
End Namespace
