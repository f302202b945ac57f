' Exposes the export settings to a WPF settings view, reading and writing most values through the
' injected IEffectiveSettings and two of them through UserSettings.Instance. After a change, most
' setters tell the owned TeamSettingsCheckboxViewModel that settings changed. The two recolor
' options exclude each other: setting one to True clears the other, and then every property is
' re-notified so the view shows both. The recolor sequence is never edited in place. Add, edit,
' delete and move each copy the list, change the copy, assign it back and re-notify all
' properties, so RecolorSequence is rebuilt with fresh indices.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.ImportExcel.Recolor
Imports LorviLin.Engine.ImportExcel.Recolor.UI.Actions
Imports LorviLin.Engine.ImportExcel.Recolor.UI.AddEdit
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Config.AccountSettings
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.AccountSettings.Settings
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Settings.ViewModels
    Public Class ExportSettingsViewModel
        Inherits NotifyPropertyChangedBase

        ''' <summary>
        ''' Backing store for the export values; getters read it on every access, so this class
        ''' keeps no copy of them.
        ''' </summary>
        Private ReadOnly _effectiveSettings As IEffectiveSettings

        ''' <summary>
        ''' Assigned in the constructor before any setter can run; the setters call into it without
        ''' checking for Nothing.
        ''' </summary>
        Public Property TeamSettingsCheckboxViewModel As TeamSettingsCheckboxViewModel

#Region "Utilities"

        ''' <summary>
        ''' Evaluated on each read, so it follows the feature state at that moment.
        ''' </summary>
        Public Shared ReadOnly Property IsModelingActive As Boolean
            Get
                Return FeatureManager.GetInstance.IsFeatureActive(Features.Modelling)
            End Get
        End Property

#End Region

#Region "Export"

#Region "Export Resizing"

        Public Property ResizeRatio As Double
            Get
                Return _effectiveSettings.ExportResizeRatio
            End Get
            Set(value As Double)
                _effectiveSettings.ExportResizeRatio = value
                ' Whether this marks anything is decided inside NotifySettingsHaveChanged, which
                ' flags only under its own conditions.
                TeamSettingsCheckboxViewModel.NotifySettingsHaveChanged()
            End Set
        End Property

        Public Property ResizeChartHeight As Boolean
            Get
                Return _effectiveSettings.ExportResizeChartHeight
            End Get
            Set(value As Boolean)
                _effectiveSettings.ExportResizeChartHeight = value
                TeamSettingsCheckboxViewModel.NotifySettingsHaveChanged()
            End Set
        End Property

#End Region

#Region "Restaure recolor"

        Public Property UndoAutocolorOnExport As Boolean
            Get
                Return _effectiveSettings.ExportUndoAutocolor
            End Get
            Set(value As Boolean)
                ' Clears custom recolor first, so both options are never True at once.
                If value Then
                    _effectiveSettings.ExportCustomRecolor = False
                End If
                _effectiveSettings.ExportUndoAutocolor = value
                TeamSettingsCheckboxViewModel.NotifySettingsHaveChanged()
                ' Every property is raised, not just this one, because CustomRecolorOnExport may
                ' have been cleared above.
                NotifyAllPropertiesChanged
            End Set
        End Property

        Public Property RestoreExcelCommentsVisibility As Boolean
            Get
                Return _effectiveSettings.ExportRestoreCommentsVisibility
            End Get
            Set(value As Boolean)
                _effectiveSettings.ExportRestoreCommentsVisibility = value
                TeamSettingsCheckboxViewModel.NotifySettingsHaveChanged()
            End Set
        End Property

#End Region

#Region "Custom recolor"

        Public Property CustomRecolorOnExport As Boolean
            Get
                Return _effectiveSettings.ExportCustomRecolor
            End Get
            Set(value As Boolean)
                ' Mirror of UndoAutocolorOnExport: switching custom recolor on turns undo
                ' autocolor off.
                If value Then
                    _effectiveSettings.ExportUndoAutocolor = False
                End If
                _effectiveSettings.ExportCustomRecolor = value
                TeamSettingsCheckboxViewModel.NotifySettingsHaveChanged()
                NotifyAllPropertiesChanged
            End Set
        End Property

#Region "CustomRecolorSequence"

        ''' <summary>
        ''' Builds new ActionViewModels on every read, and each one captures its action and index at
        ''' build time. After any change the view must read this again, which the
        ''' NotifyAllPropertiesChanged calls trigger. Returns Nothing when no sequence is stored.
        ''' </summary>
        Public ReadOnly Property RecolorSequence As List(Of ActionViewModel)
            Get
                If _effectiveSettings.ExportRecolorSequence Is Nothing Then Return Nothing
                ' For a stored sequence [A, B, C], the item for B gets index 1, so its move-up
                ' delegate swaps positions 0 and 1.
                Return _effectiveSettings.ExportRecolorSequence.Select(Function(action, index) New ActionViewModel(action, index, Sub() Edit(action, index),
                                                                                                             Sub() Delete(index),
                                                                                                             Sub() MoveUp(index),
                                                                                                             Sub() MoveDown(index))).ToList
            End Get
        End Property

        Private _addRecolorActionCommand As ICommand

        ''' <summary>
        ''' Created on first read and then reused, so bindings always get the same command instance.
        ''' </summary>
        Public ReadOnly Property AddRecolorActionCommand() As ICommand
            Get
                If _addRecolorActionCommand Is Nothing Then
                    ' The command parameter is ignored.
                    _addRecolorActionCommand = New ActionCommand(Sub(parameter) AddRecolorAction(), True, "Settings export add recolor")
                End If

                Return _addRecolorActionCommand
            End Get
        End Property

        Private Sub AddRecolorAction()
            Dim addEditActionWindow As New AddEditActionWindow
            ' Any result other than True leaves the stored sequence untouched.
            If addEditActionWindow.SaferShowDialogWithOwner = True Then
                ' Starts from an empty list when nothing is stored, so the first added action
                ' becomes element 0; new actions always go at the end.
                Dim actions As New List(Of RecolorAction)
                If _effectiveSettings.ExportRecolorSequence IsNot Nothing Then
                    actions.AddRange(_effectiveSettings.ExportRecolorSequence)
                End If
                actions.Add(addEditActionWindow.UserChoice)
                _effectiveSettings.ExportRecolorSequence = actions
                ' Rebuilds RecolorSequence before the change flag is raised.
                NotifyAllPropertiesChanged()
                TeamSettingsCheckboxViewModel.NotifySettingsHaveChanged()
            End If
        End Sub

        Private Sub Edit(action As RecolorAction, index As Integer)
            Dim addEditActionWindow As New AddEditActionWindow(action)
            If addEditActionWindow.SaferShowDialogWithOwner = True Then
                Dim actions As New List(Of RecolorAction)
                If _effectiveSettings.ExportRecolorSequence IsNot Nothing Then
                    actions.AddRange(_effectiveSettings.ExportRecolorSequence)
                End If
                ' Uses the index captured when RecolorSequence was built, and replaces the action
                ' at that position in the copy.
                actions(index) = addEditActionWindow.UserChoice
                _effectiveSettings.ExportRecolorSequence = actions
                NotifyAllPropertiesChanged()
            End If
        End Sub

        Private Sub Delete(index As Integer)
            ' Only reachable from an item of RecolorSequence, which exists only when a sequence is
            ' stored, so the copy has a source.
            Dim actions As New List(Of RecolorAction)(_effectiveSettings.ExportRecolorSequence)
            actions.RemoveAt(index)
            _effectiveSettings.ExportRecolorSequence = actions
            NotifyAllPropertiesChanged()
        End Sub

        Private Sub MoveUp(index As Integer)
            ' The first element has nothing above it, so the list is left as is.
            If index = 0 Then Return
            Dim actions As New List(Of RecolorAction)(_effectiveSettings.ExportRecolorSequence)
            Dim action As RecolorAction = actions(index)
            ' Swaps with the previous slot: [A, B, C] with index 2 becomes [A, C, B].
            actions(index) = actions(index - 1)
            actions(index - 1) = action
            _effectiveSettings.ExportRecolorSequence = actions
            NotifyAllPropertiesChanged()
        End Sub

        Private Sub MoveDown(index As Integer)
            ' The last element cannot move down; the bound comes from the currently stored count.
            If index = _effectiveSettings.ExportRecolorSequence.Count - 1 Then Return
            Dim actions As New List(Of RecolorAction)(_effectiveSettings.ExportRecolorSequence)
            Dim action As RecolorAction = actions(index)
            actions(index) = actions(index + 1)
            actions(index + 1) = action
            _effectiveSettings.ExportRecolorSequence = actions
            NotifyAllPropertiesChanged()
        End Sub

#End Region

#End Region

#End Region

#Region "Destination format"

        ''' <summary>
        ''' Its name is among those handed to the team-settings checkbox below.
        ''' </summary>
        Public Property ExportReplaceDestination As Boolean
            Get
                Return _effectiveSettings.ExportReplaceDestination
            End Get
            Set(value As Boolean)
                _effectiveSettings.ExportReplaceDestination = value
                TeamSettingsCheckboxViewModel.NotifySettingsHaveChanged()
            End Set
        End Property

        Public Property PreserveCellsVisibility As Boolean
            Get
                ' Read from UserSettings.Instance rather than the effective settings, and its name
                ' is not in the team-settings list built below.
                Return UserSettings.Instance.PreserveCellsVisibility
            End Get
            Set(value As Boolean)
                UserSettings.Instance.PreserveCellsVisibility = value
                TeamSettingsCheckboxViewModel.NotifySettingsHaveChanged()
            End Set
        End Property

        Public Property PreserveWidth As Boolean
            Get
                Return UserSettings.Instance.PreserveWidth
            End Get
            Set(value As Boolean)
                UserSettings.Instance.PreserveWidth = value
                TeamSettingsCheckboxViewModel.NotifySettingsHaveChanged()
            End Set
        End Property

        Public Property ExportAsPrinted As Boolean
            Get
                Return _effectiveSettings.ExportAsPrinted
            End Get
            Set(value As Boolean)
                ' Skips the write and the change flag when the value is the same.
                If _effectiveSettings.ExportAsPrinted = value Then Return
                _effectiveSettings.ExportAsPrinted = value
                TeamSettingsCheckboxViewModel.NotifySettingsHaveChanged()
            End Set
        End Property
#End Region

        Public Sub New(effectiveSettings As IEffectiveSettings)
            _effectiveSettings = effectiveSettings
            ' Must come after the field assignment, because the factory passes _effectiveSettings
            ' on.
            TeamSettingsCheckboxViewModel = CreateTeamSettingsCheckboxViewModel
        End Sub

        Private Function CreateTeamSettingsCheckboxViewModel() As TeamSettingsCheckboxViewModel
            ' These names decide which settings the team checkbox reloads from the server and
            ' copies back when it is switched off.
            Dim exportPropertyNames As String() = {
                NameOf(IEffectiveSettings.ExportResizeRatio),
                NameOf(IEffectiveSettings.ExportResizeChartHeight),
                NameOf(IEffectiveSettings.ExportUndoAutocolor),
                NameOf(IEffectiveSettings.ExportRestoreCommentsVisibility),
                NameOf(IEffectiveSettings.ExportCustomRecolor),
                NameOf(IEffectiveSettings.ExportRecolorSequence),
                NameOf(IEffectiveSettings.ExportAsPrinted),
                NameOf(IEffectiveSettings.ExportReplaceDestination)
            }
            ' Properties of ISettings whose names match go to the reload path; a listed name that
            ' ISettings lacks is simply dropped.
            Dim userSettingsProperties As IEnumerable(Of PropertyInfo) = GetType(ISettings).GetAllProperties.Where(Function(prop) exportPropertyNames.Contains(prop.Name))
            ' The matching IEffectiveSettings properties are used when team settings are turned
            ' off, to copy values back.
            Dim effectiveSettingsProperties As IEnumerable(Of PropertyInfo) =
                GetType(IEffectiveSettings).GetAllProperties.Where(Function(prop) exportPropertyNames.Contains(prop.Name))
            ' NotifyAllPropertiesChanged is the callback after a reload, so the whole view
            ' refreshes. The last argument names the UserSettings Boolean that the checkbox
            ' toggles by reflection, and it also keys the shared changed flag.
            Return New TeamSettingsCheckboxViewModel(_effectiveSettings,
                                                     userSettingsProperties,
                                                     effectiveSettingsProperties,
                                                     AddressOf NotifyAllPropertiesChanged,
                                                     NameOf(UserSettings.GetExportSettingsFromServer))
        End Function

    End Class
End Namespace
