' Gates administrative library actions. The check refuses with a warning dialog when the injected
' local cache reports it is locked, or when the library pane host reports a sync or upload in
' progress, and otherwise allows the action. The locked-cache test runs first, so when both
' conditions hold, only the indexer warning appears.
Imports LorviLin.Common.Language.Messages.Common2
Imports LorviLin.Common.Language.Messages.LibraryV2
Imports LorviLin.Engine.LibraryV2.UI.Pane
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Information
Imports LibraryUiMessages = LorviLin.Common.Language.Messages.LibraryV2.UI

Namespace LibraryV2.UI.ActionCommands
    Public Class AdminActionPermission
        Implements IAdminActionPermission
        Public Function CheckAdministrationPossibleOrWarn() As Boolean Implements IAdminActionPermission.CheckAdministrationPossibleOrWarn
            If NinjectKernel.Get(Of ILocalCache)().IsLocked Then
                DisplayWarning(LibraryUiMessages.AdminActionImpossibleWithoutIndexer, LibraryUiMessages.AdminActionImpossibleWithoutIndexerTitle)
                Return False
            ElseIf LibraryV2PaneHostForm.IsSynchronizingOrUploading Then
                DisplayWarning(LibraryUiMessages.AdminActionImpossibleWhileSyncing, LibraryUiMessages.AdminActionImpossibleWhileSyncingTitle)
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Each warning is shown in an information window built from the given title and body, with
        ''' the same fixed remaining constructor arguments every time, and with Nothing passed as
        ''' the owner.
        ''' </summary>
        Private Shared Sub DisplayWarning(bodyText As String, titleText As String)
            Dim infoViewModel = New InformationViewModel( _
                bodyText, _
                Nothing, _
                Ok, _
                False, _
                True, _
                titleText)

            Dim infoWindow = New InformationWindow(infoViewModel)
            infoWindow.SaferShowDialogWithOwner(Nothing)
        End Sub
    End Class
End Namespace
