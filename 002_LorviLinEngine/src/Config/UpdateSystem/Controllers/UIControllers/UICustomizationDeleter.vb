' Deletes a customization from the repository through a guarded UI flow. Only admins or
' integrators may proceed. The deletion is refused while other Office apps from this install are
' running. The user must explicitly confirm. The deletion then runs on a background thread behind
' a wait window. The deleter is chosen by the repository path: SharePoint for HTTPS, intranet
' otherwise. The outcome travels back through the _success field, which the background action sets
' and the UI thread reads after the wait dialog returns, showing a warning if it is still False.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Processes
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Information
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Message
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow
Imports LorviLin.Engine.Tools.UserInteractions
Imports LorviLin.Engine.Config.AccountSettings
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.Intranet
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.Interfaces
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.SharePoint
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.UI.UserPrompts.Warnings
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools

Namespace Config.UpdateSystem.Controllers.UIControllers

    Public Class UICustomizationDeleter

        Private ReadOnly _customization As Customization
        ''' <summary>
        ''' Set to True only after the deleter returns without throwing; read by DeleteWithWaitForm
        ''' once the wait dialog has returned.
        ''' </summary>
        Private _success As Boolean

        Public Sub New(customization As Customization)
            _customization = customization
            _success = False
        End Sub

        Friend Sub UIDelete()
            ' Unauthorised users or a missing customization make this a silent no-op, with no
            ' message shown.
            If Not OptionSystem.IsAdminOrIntegrator OrElse _customization Is Nothing Then
                Return
            End If
            ' A count above one means at least one other app from this install is running, so
            ' deletion is blocked and the user is told to close them.
            If OfficeProcesses.CountLorviLinAppsStartedFromCurrentInstall() > 1 Then
                Dim informationViewModel = New InformationViewModel(Messages.Instance.CustomizationExchange.CloseOtherOfficeApps, Nothing, Messages.Common2.Ok, False, True, Nothing)
                Dim informationWindow = New InformationWindow(informationViewModel)
                informationWindow.SaferShowDialogWithOwner(Nothing)
            Else
                Dim deleteMessage As String = String.Format(Messages.Instance.CustomizationExchange.ConfirmDeletion, _customization.Name)
                Dim promptService As IUserPromptService = NinjectKernel.Get(Of IUserPromptService)()
                Dim userChoice As UserChoices = promptService.Warn(New UserWarningParameters(
                            Messages.Instance.CustomizationExchange.ConfirmDeletionTitle,
                            deleteMessage).WithCustomConfirmButtonText(Messages.Instance.Common.Delete))
                ' Any choice other than confirming cancels the deletion, including dismissing the prompt.
                If userChoice <> UserChoices.Confirmation Then
                    Return
                End If
                DeleteWithWaitForm()
            End If
        End Sub

        Private Sub DeleteAction(customization As Customization)
            ' Exceptions are swallowed, so a failure shows only as _success staying False, which
            ' triggers the failure warning.
            Try
                Dim customizationDeleter As ICustomizationDeleter = CreateCustomizationDeleter()
                customizationDeleter.Delete(customization)
                _success = True
            Catch
            End Try
        End Sub

        Private Shared Function CreateCustomizationDeleter() As ICustomizationDeleter

            ' An HTTPS repository path selects the SharePoint deleter; any other path, such as a
            ' network share, uses the intranet deleter.
            If PathHelper.IsHttps(EffectiveSettings.EffectiveSettings.Instance.RepositoryPath) Then

                Return New SharepointCustomizationDeleter(SharePointService.Instance.SharePointContextFactory)
            End If
            Return New IntranetCustomizationDeleter()
        End Function

        Private Sub DeleteWithWaitForm()
            Dim statusText As String = String.Format(Messages.Instance.CustomizationExchange.DeletingTitle, _customization.Name)
            Dim viewModel = New AsyncWaitWindowViewModel(statusText, Nothing)
            ' The dispatcher wraps the engine's main-thread dispatcher so that the wait window can
            ' marshal work back to the UI thread.
            Dim actionDispatcher = New ThreadDispatcher(Engine.Instance.MainThreadDispatcher)
            Dim [action] = New AsyncWaitWindowAction(AddressOf DeleteAsyncAction, viewModel, actionDispatcher)
            Dim window = New AsyncWaitWindow(viewModel, [action], Engine.Instance)
            window.ShowTransitoryDialog(ErrorHandling.UseDefaultErrorWindow)
            ' This check depends on the background deletion having finished by the time
            ' ShowTransitoryDialog returns.
            If Not _success Then
                InformationWindow.DisplayWarningWindow(Messages.Instance.CustomizationExchange.DeleteFailure, Nothing)
            End If
        End Sub

        Private Async Function DeleteAsyncAction(statusDisplay As IStatusDisplay, dispatcher As IThreadDispatcher) As Task
            ' Task.Run keeps the blocking delete off the UI thread while the wait window is shown.
            Await Task.Run(Sub() DeleteAction(_customization))
        End Function

    End Class


End Namespace
