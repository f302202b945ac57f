' Decides, together with the user, whether a forced update of the given candidate should go ahead.
' UpdateIsPossible returns False after telling the user why when no candidate exists, or when the
' candidate is not newer than the running add-in DLL. In that up-to-date case, a deactivated or
' limited restriction on a web update replaces the plain up-to-date message. Otherwise it lists
' the open Office documents and asks for confirmation to close them, and only a confirmation
' returns True.
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.AutoUpdate.WebUpdate
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace Tools.AutoUpdate
Public Class UpdateInteractiveChecker
    ''' <summary>
    ''' May be Nothing when no finder produced a candidate.
    ''' </summary>
    Private ReadOnly _update As IUpdate

    Public Sub New(ByVal update As IUpdate)
        _update = update
    End Sub

    Public Function UpdateIsPossible() As Boolean
        Dim update = _update

        If update Is Nothing Then
            WarnUnableToRetrieveUpdates()
            Log.Warning("Unable to retrieve updates")
            Return False
        End If
        Dim latestVersion = update.Version

        If CurrentVersionIsUpToDate(latestVersion) Then
            ' If the version is limited, then we may have to inform the user with the limited message
            If Not CheckVersionRestrictions() Then
                InformVersionIsUpToDate(Messages.Instance.AutoUpdate.CurrentVersionIsUpToDate, "CheckContentControl")
            End If
            Return False
        End If

        If Not UserAgreesToForceUpdate() Then
            Log.Info("User refused to force update")
            Return False
        End If
        Return True
    End Function

    Private Shared Sub WarnUnableToRetrieveUpdates()
        UpdateErrorNotifier.Notify(Messages.Instance.AutoUpdate.UnableToRetrieveUpdates)
    End Sub

    Private Shared Function CurrentVersionIsUpToDate(ByVal latestVersion As Version) As Boolean
        Dim currentVersion = CommonTools.GetCurrentAddinDllVersion()
        Log.Info($"Current version is {currentVersion}; latest version available is {latestVersion}.")

        ' The DLL version string must parse as a Version, otherwise the constructor throws.
        Dim tCurrentVersion = New Version(currentVersion)

        Return latestVersion <= tCurrentVersion
    End Function

    Private Function CheckVersionRestrictions() As Boolean
        ' Restrictions exist only on web updates, so any other update type falls back to the plain
        ' up-to-date message.
        If Not TypeOf _update Is Global.LorviLin.Engine.Tools.AutoUpdate.WebUpdate.WebUpdate Then
            Return False
        End If
        Dim updateEx = DirectCast(_update, Global.LorviLin.Engine.Tools.AutoUpdate.WebUpdate.WebUpdate)
        ' When RestrictionInformations is Nothing, the null-conditional yields Nothing, which
        ' matches no case and lands in Case Else.
        Select Case updateEx.RestrictionInformations?.UpdateRestriction
            Case UpdateRestriction.Deactivated
                Dim message = String.Format(Messages.Instance.AutoUpdate.Deactivated, Config.ClientSettings.ClientSettingsHelper.GetClientCode())
                InformVersionIsUpToDate(message, Nothing)
                Return True
            Case UpdateRestriction.Limited
                ' The limit appears in the message next to the client code.
                Dim limit = updateEx.RestrictionInformations.VersionLimit
                Dim message = String.Format(Messages.Instance.AutoUpdate.VersionIsLimited, Config.ClientSettings.ClientSettingsHelper.GetClientCode(), limit)
                InformVersionIsUpToDate(message, Nothing)
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Shared Sub InformVersionIsUpToDate(ByVal message As String, ByVal bodyIconName As String)
        Log.Info(message)
        Dim informationViewModel = New Information.InformationViewModel(message, bodyIconName, "OK", False, False, Nothing)
        Dim informationWindow = New Information.InformationWindow(informationViewModel)
        informationWindow.SaferShowDialogWithOwner(message)
    End Sub

    Private Shared Function UserAgreesToForceUpdate() As Boolean
        Dim openApps = OfficeAppFinder.GetAllOfficeDocumentNames()
        ' Example: with open documents A and B, the message is the details text followed by "- A"
        ' and "- B" on their own lines; with none, only the details text remains.
        Dim delimiter = If(openApps.Any(), ControlChars.NewLine + "- ", String.Empty)
        Dim message = $"{Messages.Instance.AutoUpdate.ForceUpdateDetails}{delimiter}{String.Join(ControlChars.NewLine + "- ", openApps)}"

        Dim userPrompts = NinjectHelpers.NinjectKernel.[Get](Of IUserPromptService)()
        ' Cancel is the default button, so accepting the default does not close the user's
        ' applications.
        Dim choice = userPrompts.Warn(
            New Warnings.UserWarningParameters(Messages.Instance.AutoUpdate.ForceUpdate, message) _
            .WithCustomConfirmButtonText(Messages.Instance.AutoUpdate.CloseAppsAndContinue) _
            .WithCancelAsDefaultButton(True))
        ' Any choice other than Confirmation, including dismissing the dialog, counts as a
        ' refusal.
        Return choice = LorviLinTheme.Windows.Message.UserChoices.Confirmation
    End Function
End Class
End Namespace
