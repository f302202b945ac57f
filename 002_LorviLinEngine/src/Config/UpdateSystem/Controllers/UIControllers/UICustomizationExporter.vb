' Exports the user's customization, either from an unpacked customization file or from a given
' config folder, to the configured repository and reports the outcome in warning windows. UIExport
' builds the customization metadata and hands it to AttemptExport. AttemptExport picks a
' SharePoint or intranet exporter from the repository path and runs its asynchronous Export. It
' then blocks the calling thread until the exporter's completion callback fires. The callback's
' cancel flag, status and exception are then turned into log entries and a warning.
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.BackendControllers
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.Intranet
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.SharePoint
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Information

Namespace Config.UpdateSystem.Controllers.UIControllers

    Public Class UICustomizationExporter

        ''' <summary>
        ''' Creates a fresh temporary subfolder and uses it as the config folder to export. The
        ''' prior-action callback fills this folder by unpacking the customization file before the
        ''' exporter uses it.
        ''' </summary>
        Friend Shared Function UIExportFromFile(customizationFilePath As String, templatesAndStylesNameService As Interfaces.ITemplatesAndStylesNameService) As Boolean
            Dim tempFolder As DirectoryInfo = Global.LorviLin.Common.Config.FileSystem.CreateTempSubFolder()
            Return UIExport(Function(statusDisplay As WaitWindow.IStatusDisplay)
                                statusDisplay.Details = Messages.Instance.CustomizationExchange.UncompressingConfigurationFile

                                Try
                                    FileBackgroundUnpacker.Unpack(customizationFilePath, tempFolder.FullName)
                                Catch ex As Exception
                                    Log.Error($"Failed to unzip customization file {customizationFilePath}: {ex.Message}")
                                    Return False
                                End Try

                                Return True
                            End Function, tempFolder, templatesAndStylesNameService)
        End Function

        ''' <summary>
        ''' Export the user customization in last config folder or in given config folder.
        ''' </summary>
        ''' <param name="configFolder">directory of the config to export, it is the last config dir by default.</param>
        Friend Shared Function UIExport(priorActionCallback As Func(Of WaitWindow.IStatusDisplay, Boolean), configFolder As DirectoryInfo, templatesAndStylesNameService As Interfaces.ITemplatesAndStylesNameService) As Boolean
            ' The export date is stored in UTC. The "Default" name is only a placeholder that the
            ' templates-and-styles name replaces below.
            Dim newCustomization As New Customization With
                    {
                    .ExportDate = DateTime.Now.ToUniversalTime,
                    .ClientCode = ClientSettings.ClientSettingsHelper.GetClientCode(),
                    .Name = "Default",
                    .LorviLinVersion = New Version(CommonTools.GetCurrentAddinDllVersion()),
                    .User = Environment.UserName
                    }

            Dim templatesAndStylesName As String = templatesAndStylesNameService.GetTemplatesAndStylesName()
            ' A null or empty templates-and-styles name stops the export before any exporter is
            ' created, and no warning window is shown.
            If String.IsNullOrEmpty(templatesAndStylesName) Then
                Return False
            End If

            newCustomization.Name = templatesAndStylesName
            Return AttemptExport(newCustomization, priorActionCallback, configFolder)
        End Function

        ''' <summary>
        ''' Both gates must pass, and the licensing check runs first, so a user who is not an admin
        ''' or integrator never triggers a requirement's failure callback. Only the first failing
        ''' requirement's callback is invoked.
        ''' </summary>
        Friend Shared Function CheckExportPossible(requirementsSequence As Tools.UI.Validation.Requirements.RequirementsSequence) As Boolean
            If Licensing.OptionSystem.IsAdminOrIntegrator = False Then
                Return False
            End If

            Dim firstFailingRequirement As Tools.UI.Validation.Requirements.IRequirement = requirementsSequence.GetFirstFailingRequirement()
            If firstFailingRequirement IsNot Nothing Then
                firstFailingRequirement.FailedCallback()
                Return False
            End If

            Return True
        End Function

        Private Shared Function CreateCustomizationExporter(customization As Customization, configFolder As DirectoryInfo) As CustomizationExporterBase
            ' An https repository path selects the SharePoint exporter, which also receives the
            ' shared SharePoint context factory. Every other path uses the intranet exporter.
            If IsSharepoint() Then
                Return New SharepointCustomizationExporter(customization, SharePointService.Instance.SharePointContextFactory, configFolder)
            Else
                Return New IntranetCustomizationExporter(customization, configFolder)
            End If
        End Function

        Private Shared Function IsSharepoint() As Boolean
            Return PathHelper.IsHttps(AccountSettings.EffectiveSettings.EffectiveSettings.Instance.RepositoryPath)
        End Function

        Private Shared Function AttemptExport(customization As Customization, priorActionCallback As Func(Of WaitWindow.IStatusDisplay, Boolean), configFolder As DirectoryInfo) As Boolean
            Dim userCanceled As Boolean
            Dim exportResult As OperationStatus
            Dim exportException As Exception = Nothing

            ' Export reports completion through a callback, so this event turns the asynchronous
            ' export into a blocking call. The method returns only after that callback has set the
            ' event.
            Dim waitHandle As New Threading.ManualResetEvent(False)
            Dim customizationExporter As CustomizationExporterBase = CreateCustomizationExporter(customization, configFolder)

            customizationExporter.Export(
                priorActionCallback,
                Sub(userCanceledResult As Boolean, operationResult As OperationStatus, ex As Exception)
                    ' These captured locals are written before Set, so they hold the exporter's
                    ' results once WaitOne returns.
                    userCanceled = userCanceledResult
                    exportResult = operationResult
                    exportException = ex
                    waitHandle.Set()
                End Sub)
            waitHandle.WaitOne()

            DisplayExportResult(userCanceled, exportResult, exportException)

            ' The return value depends only on the status, so a canceled or failed export yields
            ' False.
            Return exportResult = OperationStatus.Success
        End Function

        Private Shared Sub DisplayExportResult(userCanceled As Boolean, result As OperationStatus, ex As Exception)
            ' The checks run in a fixed order: cancellation, then exception, then PathTooLong,
            ' then any other non-success status. For example, if the user canceled and an
            ' exception was also reported, only the canceled warning appears and the exception is
            ' neither logged nor shown.
            If userCanceled Then
                DisplayWarning(Messages.Instance.CustomizationExchange.PublicationWasCanceled)
            ElseIf ex IsNot Nothing Then
                Log.Fatal("[ConfigUpdate] Export of new customization failed with ex: " & ex.Message)
                DisplayWarning(Messages.Instance.CustomizationExchange.PublicationFailed & ex.Message)
            ElseIf result = OperationStatus.PathTooLong Then
                Log.Info("[ConfigUpdate] Export of new customization failed because remote path is too long.")
                DisplayWarning(Messages.Instance.CustomizationExchange.PublicationFailedPathTooLong)
            ElseIf result <> OperationStatus.Success Then
                Log.Info("[ConfigUpdate] Export of new customization failed for an unknown reason.")
                ' The repository path is formatted into the localized message, so the user can see
                ' which location the publication failed for.
                Dim errorMessage = String.Format(Messages.Instance.CustomizationExchange.PublicationFailedNoException, AccountSettings.EffectiveSettings.EffectiveSettings.Instance.RepositoryPath)
                DisplayWarning(errorMessage)
            Else
                Log.Info("[ConfigUpdate] Export of new customization was successful")
            End If
        End Sub

        Private Shared Sub DisplayWarning(label As String, Optional title As String = Nothing)
            InformationWindow.DisplayWarningWindow(label, title)
        End Sub

    End Class
End Namespace
