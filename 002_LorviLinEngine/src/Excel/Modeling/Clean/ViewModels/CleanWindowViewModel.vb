' Drives the clean window, with one CleanOperationViewModel per option and a HasAtLeastOneAction
' flag for enabling the run. CleanCommand runs the clean. Toggling an option raises a change for
' HasAtLeastOneAction through Refresh, so bindings re-read it. When the command runs, the checked
' options are turned into a sequence of clean actions that Engine.Excel.TryClean consumes.
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.Excel.Modeling.Clean.Action
Imports LorviLin.Engine.Excel.Modeling.Clean.Settings
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking

Namespace Excel.Modeling.Clean.ViewModels
    Public Class CleanWindowViewModel
        Inherits NotifyPropertyChangedBase

        Public Property RemoveFullyCorruptedNames As CleanOperationViewModel
        Public Property RemoveCorruptedNames As CleanOperationViewModel
        Public Property RemoveUnavailableNames As CleanOperationViewModel
        Public Property RemoveThirdPartyNames As CleanOperationViewModel
        Public Property RemoveUnusedStyles As CleanOperationViewModel
        Public Property CropSpreadsheets As CleanOperationViewModel
        Public Property CleanCommand As ICommand


        Public Sub New()
            ' Only fully corrupted names and unused styles start checked. The options that may
            ' remove valid references carry a warning.
            Me.RemoveFullyCorruptedNames = New CleanOperationViewModel(True, Messages.CleanWindow.RemoveFullyCorruptedNames, Messages.CleanWindow.RemoveFullyCorruptedNamesTooltip)
            Me.RemoveCorruptedNames = New CleanOperationViewModel(False, Messages.CleanWindow.RemoveNamesWithError, Messages.CleanWindow.RemoveNamesWithErrorTooltip, Messages.CleanWindow.RemoveValidReferencesWarning)
            Me.RemoveUnavailableNames = New CleanOperationViewModel(False, Messages.CleanWindow.RemoveUnavailableNames, Messages.CleanWindow.RemoveUnavailableNamesTooltip, Messages.CleanWindow.RemoveValidReferencesWarning)
            Me.RemoveThirdPartyNames = New CleanOperationViewModel(False, Messages.CleanWindow.RemoveNamesWithThirdPartyNames)
            Me.RemoveUnusedStyles = New CleanOperationViewModel(True, Messages.CleanWindow.RemoveUnusedStyles, Messages.CleanWindow.RemoveUnusedStylesTooltip)
            Me.CropSpreadsheets = New CleanOperationViewModel(False, Messages.CleanWindow.Crop, Messages.CleanWindow.CropTooltip, Messages.CleanWindow.CropWarning)

            ' The command parameter is the window, which TryCleanDocument hides and then either
            ' closes or shows again.
            Me.CleanCommand = New ActionCommand(Of Window)(Sub(window) Me.TryCleanDocument(window), True, "Clean")

            ' The flag is not stored. It is recomputed from the check boxes each time it is read.
            AddHandler Me.RemoveFullyCorruptedNames.Toggled, AddressOf Refresh
            AddHandler Me.RemoveCorruptedNames.Toggled, AddressOf Refresh
            AddHandler Me.RemoveUnavailableNames.Toggled, AddressOf Refresh
            AddHandler Me.RemoveUnusedStyles.Toggled, AddressOf Refresh
            AddHandler Me.CropSpreadsheets.Toggled, AddressOf Refresh

            Me.NotifyPropertyChanged(NameOf(HasAtLeastOneAction))
        End Sub

        Private Sub Refresh(value As Boolean)
            Me.NotifyPropertyChanged(NameOf(HasAtLeastOneAction))
        End Sub

        ''' <summary>
        ''' Any one of the four name options is enough to schedule the single name-deletion action.
        ''' </summary>
        Private ReadOnly Property RemoveNames As Boolean
            Get
                Return Me.RemoveCorruptedNames.IsChecked OrElse Me.RemoveFullyCorruptedNames.IsChecked OrElse Me.RemoveUnavailableNames.IsChecked OrElse Me.RemoveThirdPartyNames.IsChecked
            End Get
        End Property

        Public ReadOnly Property HasAtLeastOneAction As Boolean
            Get
                Return Me.RemoveNames OrElse Me.RemoveUnusedStyles.IsChecked OrElse Me.CropSpreadsheets.IsChecked
            End Get
        End Property

        Private Sub TryCleanDocument(window As Window)
            ' The window is hidden while the clean runs. On failure it is shown again with the
            ' same choices, and on success it is closed.
            window.Hide()

            ' The launch is tracked before the outcome is known, so failed runs are counted too.
            StatsTracker.TrackSingleAction(LorviLinActions.XLSCleanLaunch)
            Dim isSuccess As Boolean = Engine.Excel.TryClean(Me.Actions)
            If isSuccess Then
                window.Close()
            Else
                window.Show()
            End If
        End Sub

        ''' <summary>
        ''' As an iterator, the body runs each time the sequence is enumerated, not when the
        ''' property is read, and each run reads the settings and creates fresh action objects.
        ''' Actions come in a fixed order: crop, then unused styles, then names.
        ''' </summary>
        Private ReadOnly Iterator Property Actions As IEnumerable(Of ICleanAction)
            Get
                Dim cleanActionMessages = Messages.Instance.Excel.Modeling.Clean.CleanAction
                ' The crop settings are read from the user's local settings at the moment of
                ' enumeration.
                Dim settings As New ExcelCleanSettingsDTO(LocalSettings.UserSettings.Instance)
                If Me.CropSpreadsheets.IsChecked Then
                    Yield New CropCleanAction(settings, cleanActionMessages)
                End If
                If Me.RemoveUnusedStyles.IsChecked Then
                    Yield New RemoveUnusedStylesCleanAction(cleanActionMessages)
                End If
                If Me.RemoveNames Then
                    Yield New DeleteCorruptedNamesCleanAction(cleanActionMessages, Me.RemoveCorruptedNames.IsChecked, Me.RemoveFullyCorruptedNames.IsChecked, Me.RemoveUnavailableNames.IsChecked, Me.RemoveThirdPartyNames.IsChecked, Me.RemoveThirdPartyNames.IsChecked)
                End If
            End Get
        End Property
    End Class
End Namespace
