' Backs the customization and version controls of an Office ribbon: it builds dynamic menu XML,
' supplies label, tooltip and client-code text, and opens dialog windows for switching, saving,
' discarding, generating setups and downloading cloud customizations. Most actions first check
' that the config folder's parent is the integrator Git repository, and setup generation and cloud
' download also stop when Git reports pending changes. Label text lives in three fields that
' InitCurrentConfig refreshes; once a switch callback stores the restart-needed text, those fields
' are frozen. Production versions are fetched once into _prodVersions, which both the version menu
' and the version switch read, so the menu must be built before a version button can act.
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config.ClientSettings
Imports LorviLin.Common.Config
Imports Microsoft.Office.Core
Imports LorviLin.Engine.IntegratorTools.Git
Imports LorviLin.Engine.IntegratorTools.Service
Imports LorviLin.Engine.IntegratorTools.ViewModels
Imports LorviLin.Engine.IntegratorTools.Views
Imports LorviLin.Common
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Engine.OfficeAddin
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports System.Text
Imports LorviLin.Engine.PowerPoint.Customization
Imports LorviLin.Common.RepositoryManagement
Imports LorviLin.Engine.Tools.AutoUpdate
Imports System.Windows
Imports LorviLin.Engine.Tools.AutoUpdate.Helpers
Imports LorviLin.Engine.Tools.AutoUpdate.WebUpdate
Imports LorviLin.Engine.Tools.Extensions
Imports System.Threading.Tasks

Namespace IntegratorTools
Public Class CustomizationRibbon
    ''' <summary>
    ''' Both IDs are passed to InvalidateControl so Office calls the matching label callbacks again
    ''' after an account switch.
    ''' </summary>
    Private Const CustomizationControl As String = "ChangeCustomizationMenu"
    Private Const CustomizationDisplay As String = "CustomizationClientCode"
    ''' <summary>
    ''' Maps a version string such as "2.4.1" to its installer file; stays Nothing until
    ''' GetProductionVersionsMenu first succeeds, and nothing shown here clears it afterwards.
    ''' </summary>
    Private _prodVersions As Dictionary(Of String, IFile)
    ''' <summary>
    ''' Either "N/A", the customization name from CustomizationService, or the restart-needed
    ''' message that marks the session as stale.
    ''' </summary>
    Private _customizationLabel As String
    ''' <summary>
    ''' Same value cut to 20 characters plus an ellipsis, for the narrow ribbon label.
    ''' </summary>
    Private _shortCustomizationLabel As String
    Private _clientCodeLabel As String

    Public Sub ShowSetupGenerationWindow()
        If Not IsConfigurationPathValid() Then
            Return
        End If
        ' The branch name is read before the pending-changes check, but it is only parsed
        ' afterwards inside the Try, so a parse failure reaches the message box rather than the
        ' ribbon.
        Dim currentBranchName = GitHelper.GetCurrentBranchName(FileSystem.ConfigFolder.Parent.FullName)
        If PendingChanges() Then
            Return
        End If
        Try
            ' Create IBasicClientInfo object
            Dim infos = BranchNameParser.ParseBranchName(currentBranchName)
            ' Create viewmodel
            Dim viewModel = New SetupGenerationViewModel(infos)
            ' Create window and show
            Dim window = New SetupGenerationWindow(viewModel)
            WindowExtensions.SaferShowDialogWithOwner(window)
        Catch ex As Exception
            ' Any failure in parsing, view-model or window construction is shown to the user with
            ' its raw message instead of being logged.
            UserDialog.ShowMsgBox(ex.Message, MsgBoxStyle.MsgBoxSetForeground,
                                  Messages.Instance.Customization.GenerateSetupFailedTitle)
        End Try
    End Sub

    ''' <summary>
    ''' Only this callback refreshes state; the tooltip and client-code callbacks return whatever
    ''' the last refresh or switch callback left, which is Nothing if neither has run yet.
    ''' </summary>
    Public Function GetCurrentCustomizationLabel() As String
        InitCurrentConfig()
        Return _shortCustomizationLabel
    End Function
    Public Function GetCurrentCustomizationToolTip() As String
        Return $"Customization: {_customizationLabel}"
    End Function
    Public Function GetCurrentClientCode() As String
        Return _clientCodeLabel
    End Function

    Public Function GetCustomizationMenu() As String
        ' The onAction names are the public callbacks defined further down; message texts are
        ' inserted into the XML attributes without escaping.
        Dim customizationMenu As New StringBuilder("<menu xmlns=""http://schemas.microsoft.com/office/2006/01/customui"" >")
        customizationMenu.Append($"<button id=""gitSwitch"" label=""{Messages.Instance.Customization.SwitchAccountTitle}"" onAction=""{"OnCustomizationSwitchAction"}"" />")
        customizationMenu.Append($"<button id=""gitSave"" label=""{Messages.Instance.Customization.SaveChangesTitle}"" onAction=""{"OnCustomizationSaveAction"}"" />")
        customizationMenu.Append($"<button id=""gitDiscard"" label=""{Messages.Instance.Customization.DiscardChangesTitle}"" onAction=""{"OnCustomizationDiscardAction"}"" />")
        customizationMenu.Append("</menu>")
        Return customizationMenu.ToString()
    End Function

    Public Sub OnCustomizationSwitchAction()
        If Not IsConfigurationPathValid() Then
            Return
        End If
        Try
            'Reset user registered templates
            TemplateBackup.RemoveAllGeneralTemplateBackups()
            ' The lambda runs when the window reports a switch: it stores the restart-needed texts
            ' and invalidates both controls, so Office re-reads the labels and InitCurrentConfig
            ' keeps them instead of reloading.
            Dim accountManagementWindow = New AccountManagementWindow(FileSystem.ConfigFolder.Parent.FullName, Sub()
                                                                                                                   _customizationLabel = Messages.Instance.Customization.RestartNeeded
                                                                                                                   _shortCustomizationLabel = Messages.Instance.Customization.RestartNeededShort
                                                                                                                   _clientCodeLabel = "N/A"
                                                                                                                   LorviLinRibbon.Ribbon.InvalidateControl(CustomizationControl)
                                                                                                                   LorviLinRibbon.Ribbon.InvalidateControl(CustomizationDisplay)
                                                                                                               End Sub)
            WindowExtensions.SaferShowDialogWithOwner(accountManagementWindow)
        Catch ex As Exception
            Log.Error("Unable to open customization management window", ex)
        End Try
    End Sub

    Public Sub OnCloudCustomizationSwitchAction()
        If Not IsConfigurationPathValid() Then
            Return
        End If
        Try
            'Reset user registered templates
            TemplateBackup.RemoveAllGeneralTemplateBackups()
            ' Same flow as the local switch, but through the cloud account window; the callback
            ' sets the identical restart-needed state.
            Dim accountManagementWindow = New CloudAccountManagementWindow(FileSystem.ConfigFolder.Parent.FullName, Sub()
                                                                                                                         _customizationLabel = Messages.Instance.Customization.RestartNeeded
                                                                                                                         _shortCustomizationLabel = Messages.Instance.Customization.RestartNeededShort
                                                                                                                         _clientCodeLabel = "N/A"
                                                                                                                         LorviLinRibbon.Ribbon.InvalidateControl(CustomizationControl)
                                                                                                                         LorviLinRibbon.Ribbon.InvalidateControl(CustomizationDisplay)
                                                                                                                     End Sub)
            WindowExtensions.SaferShowDialogWithOwner(accountManagementWindow)
        Catch ex As Exception
            Log.Error("Unable to open customization management window", ex)
        End Try
    End Sub

    Public Shared Function GetCurrentVersionLabel() As String
        Try

            ' Produces labels like "v3.2.0", using whatever format GetCurrentVersion returns.
            Return $"v{VersionHelper.GetCurrentVersion()}"
        Catch ex As Exception
            Log.Error("Unable to retrieve currently installed LorviLin version", ex)
            ' An empty label keeps the ribbon drawing when the version cannot be read.
            Return ""
        End Try
    End Function

    Public Shared Sub OnCustomizationSaveAction()
        If Not IsConfigurationPathValid() Then
            Return
        End If
        Try
            'Reset user registered templates
            TemplateBackup.RemoveAllGeneralTemplateBackups()
            Dim accountSaveWindow = New AccountSaveWindow(FileSystem.ConfigFolder.Parent.FullName)
            WindowExtensions.SaferShowDialogWithOwner(accountSaveWindow)
        Catch ex As Exception
            Log.Error("Unable to open customization management window", ex)
        End Try
    End Sub

    Public Shared Function IsDesktopCustomizationUsed() As Boolean
        ' Plain string equality, so paths that differ only in case or in a trailing separator
        ' count as different.
        Return FileSystem.PathToConfigFolder = FileSystem.IntegratorGitRepo
    End Function

    Public Shared Function IsDefaultCustomizationUsed() As Boolean
        Return FileSystem.PathToConfigFolder = FileSystem.InstallFolder
    End Function

    Public Sub OnCustomizationDiscardAction()
        If Not IsConfigurationPathValid() Then
            Return
        End If
        Try
            'Reset user registered templates
            TemplateBackup.RemoveAllGeneralTemplateBackups()
            Dim accountDiscardWindow = New AccountDiscardWindow(FileSystem.ConfigFolder.Parent.FullName)
            WindowExtensions.SaferShowDialogWithOwner(accountDiscardWindow)
        Catch ex As Exception
            Log.Error("Unable to open the customization management discard window", ex)
        End Try
    End Sub

    Private Sub InitCurrentConfig()
        ' The restart-needed text acts as a sentinel: after a switch, the labels must not be
        ' replaced by data from the configuration that is still loaded.
        If _customizationLabel = Messages.Instance.Customization.RestartNeeded Then
            Return
        End If
        _clientCodeLabel = ClientSettingsHelper.GetClientCode()
        Dim currentConfig = FileSystem.GetPathToConfigFolder()
        ' Uses GetPathToConfigFolder, whereas IsConfigurationPathValid compares
        ' ConfigFolder.Parent; any configuration outside the Git repo shows "N/A" for both labels.
        If currentConfig <> FileSystem.IntegratorGitRepo Then
            _customizationLabel = "N/A"
            _shortCustomizationLabel = "N/A"
        Else
            _customizationLabel = Service.CustomizationService.GetCurrentCustomization()
            _shortCustomizationLabel = GetShortString(_customizationLabel)
        End If
    End Sub

    Private Shared Function GetShortString(message As String) As String
        ' A 25-character name becomes its first 20 characters plus Chr(133), the ellipsis in the
        ' Windows-1252 code page; a name of exactly 20 characters is returned unchanged.
        Return If(message.Length > 20, message.Substring(0, 20) + Chr(133), message)
    End Function

    Private Function CreateMenuWithVersions() As String
        Dim label As New StringBuilder("<menu xmlns=""http://schemas.microsoft.com/office/2006/01/customui"" >")
        ' Sorting by System.Version puts "1.10.0" before "1.9.0", where a string sort would not; a
        ' key that Version cannot parse throws here, and GetProductionVersionsMenu catches that.
        For Each version In _prodVersions.Keys.OrderByDescending(Function(v) New Version(v))
            ' Dots are swapped for underscores to form the control id, e.g. "2.4.1" gives
            ' "vers2_4_1"; SwitchToVersionAction reverses this to find the dictionary key.
            label.Append($"<button id=""vers{version.Replace(".", "_")}"" label=""v{version}"" onAction=""SwitchToVersion"" />")
        Next
        label.Append("</menu>")
        Return label.ToString()
    End Function

    Public Sub PointConfigFolderOnDefault()
        Try
            ' Deleting the registry value makes the configuration resolve to the install folder,
            ' which the toast reports.
            RegistryLocations.DeletePathToConfigFolderValue()
            Dim toaster As Tools.UI.WPF.Toasters.IToasterDisplayer = Tools.NinjectHelpers.NinjectKernel.Get(Of Tools.UI.WPF.Toasters.IToasterDisplayer)()
            Dim message As String = String.Format(Messages.Instance.Customization.ChangeConfigLocationSuccess, FileSystem.InstallFolder)
            Dim toasterVM As New Tools.UI.WPF.Toasters.ViewModels.ToasterViewModel(message, "")
            toaster.Display(toasterVM, Nothing)
        Catch ex As Exception
            Log.Error("Error while changing Customization path to Install folder", ex)
        End Try
    End Sub

    Public Sub PointConfigFolderOnGitRepo()
        Try
            Dim installPath As String = FileSystem.IntegratorGitRepo
            RegistryLocations.AddPathToConfigFolderKey(installPath)
            Dim message As String
            ' After writing the key, the resolved path is read back to confirm it took effect
            ' rather than trusting the registry write.
            Dim success As Boolean = FileSystem.GetPathToConfigFolder() = installPath
            If success Then
                message = String.Format(Messages.Instance.Customization.ChangeConfigLocationSuccess, installPath)
            Else
                ' On mismatch the value is removed again, so the registry does not keep pointing
                ' at a location that was not adopted.
                RegistryLocations.DeletePathToConfigFolderValue()
                message = String.Format(Messages.Instance.Customization.ChangeConfigLocationFailure, installPath)
            End If
            Dim toaster As Tools.UI.WPF.Toasters.IToasterDisplayer = Tools.NinjectHelpers.NinjectKernel.Get(Of Tools.UI.WPF.Toasters.IToasterDisplayer)()
            Dim toasterVM As New Tools.UI.WPF.Toasters.ViewModels.ToasterViewModel(message, String.Empty)
            toaster.Display(toasterVM, Nothing)
        Catch ex As Exception
            Log.Error("Error while changing Customization path to IntegratorGitRepo", ex)
        End Try
    End Sub

    Private Shared Function IsConfigurationPathValid() As Boolean
        ' Only the Git repository configuration can be switched, saved, discarded or packaged; any
        ' other location gets an explanatory dialog and False.
        If FileSystem.ConfigFolder.Parent.FullName <> FileSystem.IntegratorGitRepo Then
            UserDialog.ShowMsgBox(String.Format(Messages.Instance.Customization.WrongConfigurationPathDescription, FileSystem.IntegratorGitRepo),
                MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Customization.WrongConfigurationPathTitle)
            Return False
        End If
        Return True
    End Function

    Private Shared Function PendingChanges() As Boolean
        ' Any pending change blocks the caller, and the dialog is shown here, so callers only need
        ' to return on True.
        If GitHelper.GetPendingChanges(FileSystem.ConfigFolder.Parent.FullName).Any() Then
            UserDialog.ShowMsgBox(Messages.Instance.Customization.GenerateSetupErrorPendingChanges,
                                  MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Customization.GenerateSetupFailedTitle)
            Return True
        End If

        Return False
    End Function

    Public Sub DownloadCloudCustomization()
        If Not IsConfigurationPathValid() Then
            Return
        End If
        If PendingChanges() Then
            Return
        End If
        Dim currentBranchName = GitHelper.GetCurrentBranchName(FileSystem.ConfigFolder.Parent.FullName)

        Dim infos = BranchNameParser.ParseBranchName(currentBranchName)

        ' Only an AccountWithBasicInfo carries the AccountId the cloud download needs; other
        ' parsed branch types stop here with a dialog.
        Dim cloudInfos = TryCast(infos, AccountWithBasicInfo)
        If cloudInfos Is Nothing Then
            UserDialog.ShowMsgBox("couldn't get account id", MsgBoxStyle.MsgBoxSetForeground)
            Return
        End If

        Dim info As Tools.UserInfo = Tools.UserInfo.GetCurrentInstance()
        CustomizationCloud.UIDownload(info.CodeClient, cloudInfos.AccountId)
    End Sub

    Public Async Function GetProductionVersionsMenu() As Task(Of String)
        Try
            ' Cached after the first success; a failed fetch leaves the field Nothing, so the next
            ' menu opening tries the server again.
            If _prodVersions Is Nothing Then
                Dim finder As New VersionsFinder
                _prodVersions =
                    Await finder.GetVersionsCompatibleWithInstalledCertificates()
            End If
            Return CreateMenuWithVersions()
        Catch ex As Exception
            Log.Error("Unable to retrieve LorviLin production versions", ex)
            UserDialog.ShowMsgBox(Messages.Instance.Customization.ErrorLoadingVersions, MsgBoxStyle.MsgBoxSetForeground,
                                  "Error from server")
            ' An empty string is returned after the error dialog so the dynamic menu callback
            ' still gets a string.
            Return ""
        End Try
    End Function

    Public Async Function SwitchToVersion(control As IRibbonControl) As Task
        Dim forceUpdateHelper As New ForceUpdateToasterHelper()

        ' The switch runs inside the helper's installation toaster, which receives the control and
        ' passes it on to SwitchToVersionAction.
        Await forceUpdateHelper.WithInstallationToaster(AddressOf SwitchToVersionAction, control)
    End Function

    Private Async Function SwitchToVersionAction(control As IRibbonControl) As Task
        ' Substring(4) drops the "vers" prefix, so "vers2_4_1" gives "2.4.1"; this key must exist
        ' in _prodVersions, which the menu build fills.
        Dim version = control.Id.Substring(4).Replace("_", ".")
        Dim file = _prodVersions(version)
        Dim updater As New Tools.AutoUpdate.WebUpdate.WebUpdate(version, file, Tools.AutoUpdate.WebUpdate.UpdateChannel.Production, New UpdateRestrictionInformations() With {.UpdateRestriction = UpdateRestriction.None})
        ' Task.Run moves the download and forced installation off the calling thread, and the
        ' await keeps the toaster open until it ends.
        Await Task.Run(Sub() AutoUpdaterRepository.UpdateForcerInstance.DownloadAndForceInstallOf(updater, Nothing))
    End Function
End Class
End Namespace
