' Backs a "use team settings" checkbox whose value is a Boolean property of UserSettings.Instance,
' found by reflection from the name given to the constructor. Turning it on asks for confirmation
' and then restarts a task that updates account settings from the web service, resets the given
' user settings and runs the owner's callback. Turning it off copies the current effective values
' back through the given properties. A shared set records the names whose change was flagged, so
' instances built with the same name share HaveSettingsChanged.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports LorviLin.Common.Language
Imports LorviLin.Common.Processes
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Config.AccountSettings
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.Tools.UI.WPF.AsyncTask
Imports LorviLin.Common.UserDialog

Namespace Settings.ViewModels
    Public Class TeamSettingsCheckboxViewModel
        Inherits NotifyPropertyChangedBase

        ''' <summary>
        ''' Shared by every instance in the process; this class only adds to it and never removes,
        ''' so a flag stays set once raised.
        ''' </summary>
        Private Shared ReadOnly NamesOfPropertiesThatHaveChanged As ISet(Of String) = New HashSet(Of String)

        ''' <summary>
        ''' Both the UserSettings property name and the key into the shared set.
        ''' </summary>
        Private ReadOnly _propertyName As String
        Private ReadOnly _downloadSettingsTaskMonitor As ResetableTaskMonitor(Of Boolean)
        Private ReadOnly _copyAccountSettingsToUserSettings As Action
        Private ReadOnly _getUseTeamSettings As Func(Of Boolean)
        Private ReadOnly _setUseTeamSettings As Action(Of Boolean)

        Public Property UseTeamSettings As Boolean
            Get
                Return _getUseTeamSettings.Invoke
            End Get
            Set(value As Boolean)
                ' Returning early on an unchanged value avoids both the dialog and a restart of
                ' the download.
                If UseTeamSettings = value Then Return
                If value AndAlso Not UserConfirmsTeamSettingsUsage() Then Return
                _setUseTeamSettings.Invoke(value)
                If value Then
                    ' Each time the checkbox is enabled, a fresh download run starts.
                    _downloadSettingsTaskMonitor.ResetAndStartTask()
                Else
                    _copyAccountSettingsToUserSettings.Invoke()
                End If
                NotifyPropertyChanged()
                NotifySettingsHaveChanged()
            End Set
        End Property

        Public Sub NotifySettingsHaveChanged()
            ' Flags only when more than one Office app has started in this session; otherwise the
            ' call does nothing.
            If OfficeProcesses.CountStartedOfficeAppsInCurrentSession > 1 Then
                ' Once flagged, later calls return without raising PropertyChanged again.
                If HaveSettingsChanged Then Return
                HaveSettingsChanged = True
                NotifyPropertyChanged(NameOf(HaveSettingsChanged))
            End If
        End Sub

        Public ReadOnly Property IsDownloadRunning As Boolean
            Get
                Return _downloadSettingsTaskMonitor.IsRunning
            End Get
        End Property

        Public Property HaveSettingsChanged As Boolean
            Get
                Return NamesOfPropertiesThatHaveChanged.Contains(_propertyName)
            End Get
            Private Set(value As Boolean)
                ' Only a change from False to True is stored; assigning False does nothing, so the
                ' flag cannot be cleared here.
                If Not value OrElse HaveSettingsChanged Then Return
                NamesOfPropertiesThatHaveChanged.Add(_propertyName)
            End Set
        End Property

        Public Sub New(
            effectiveSettings As IEffectiveSettings,
            userSettingsProperties As IEnumerable(Of PropertyInfo),
            effectiveSettingsProperties As IEnumerable(Of PropertyInfo),
            callback As Action,
            propertyName As String)
            _propertyName = propertyName
            _downloadSettingsTaskMonitor = CreateDownloadSettingsTaskMonitor(effectiveSettings, userSettingsProperties, callback)
            _copyAccountSettingsToUserSettings = Sub() CopyAccountSettingsToUserSettings(effectiveSettings, effectiveSettingsProperties)
            ' The accessor and mutator bind to the UserSettings.Instance present at construction,
            ' and the property must be a Boolean for the DirectCast to succeed.
            _getUseTeamSettings = GetAccessorDelegate(propertyName)
            _setUseTeamSettings = GetMutatorDelegate(propertyName)
            ' Any property change on the monitor is forwarded as a change of IsDownloadRunning,
            ' whichever property it was.
            AddHandler _downloadSettingsTaskMonitor.PropertyChanged, Sub(sender, args) NotifyPropertyChanged(NameOf(IsDownloadRunning))
        End Sub

        Private Shared Sub CopyAccountSettingsToUserSettings(
            effectiveSettings As IEffectiveSettings,
            settingsProperties As IEnumerable(Of PropertyInfo))
            For Each prop As PropertyInfo In settingsProperties
                ' Reads each effective value and writes it back through the same property; where
                ' the setter stores it is up to IEffectiveSettings.
                prop.SetValue(effectiveSettings, prop.GetValue(effectiveSettings))
            Next
        End Sub

        Private Shared Function CreateDownloadSettingsTaskMonitor(
            effectiveSettings As IEffectiveSettings,
            userSettingsProperties As IEnumerable(Of PropertyInfo),
            callback As Action) As ResetableTaskMonitor(Of Boolean)
            Return TaskMonitorFactory.BuildResetable(Of Boolean)(Function() ReloadAccountSettingsAsync(effectiveSettings, userSettingsProperties, callback), False)
        End Function

        Private Shared Function GetAccessorDelegate(propertyName As String) As Func(Of Boolean)
            Dim instance As UserSettings = UserSettings.Instance
            Dim propertyInfo As PropertyInfo = GetType(UserSettings).GetProperty(propertyName)
            ' Calls the getter on each read, so the value is never cached.
            Return Function() DirectCast(propertyInfo.GetMethod.Invoke(instance, Nothing), Boolean)
        End Function

        Private Shared Function GetMutatorDelegate(propertyName As String) As Action(Of Boolean)
            Dim instance As UserSettings = UserSettings.Instance
            Dim propertyInfo As PropertyInfo = GetType(UserSettings).GetProperty(propertyName)
            Return Sub(value) propertyInfo.SetMethod.Invoke(instance, New Object() {value})
        End Function

        Private Shared Function UserConfirmsTeamSettingsUsage() As Boolean
            Dim dialogResult As DialogResult = ShowMessageBox(Messages.SettingsWindow.UseTeamSettingsWarningMessage,
                                                              Messages.SettingsWindow.UseTeamSettingsWarningTitle,
                                                              MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
            ' Only OK counts as consent; closing the box or pressing Cancel refuses.
            Return dialogResult = DialogResult.OK
        End Function

        Private Shared Async Function ReloadAccountSettingsAsync(
            effectiveSettings As IEffectiveSettings,
            settingsProperties As IEnumerable(Of PropertyInfo),
            callback As Action) As Task(Of Boolean)
            Dim accountSettings As New AccountWebSettingsService(effectiveSettings)
            ' The update is awaited first, so the resets below work on the freshly downloaded
            ' account values.
            Await accountSettings.UpdateAsync
            For Each prop As PropertyInfo In settingsProperties
                ' Resets each ISettings property that matched the export names.
                effectiveSettings.ResetUserSetting(prop)
            Next
            UserSettings.Instance.ResetLibraryRootVisibilities()
            UserSettings.Instance.ResetDynamicLibraryVisibilities()
            ' Runs only after all resets succeed; if UpdateAsync throws, the exception ends the
            ' task before the callback and nothing is reset.
            callback.Invoke
            Return True
        End Function

    End Class
End Namespace
