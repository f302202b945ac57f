' Shuts down the Office applications of the current session in two stages: first a graceful stage,
' then forced process kills. Applications whose type differs from the current host are quit
' outright. In the application of the host's type, every document except the current application's
' active one is closed with CloseIfSaved. The second kill pass and quitting the current
' application happen only when killCurrentAppToo is True. Graceful failures are logged and
' swallowed so that the kill passes still run.
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Processes
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeApplication

Namespace Tools
Friend Class OfficeAppEnder

    Friend Shared Sub EndAll(ByVal killCurrentAppToo As Boolean)
        ' The list is built before anything is quit, so it reflects the applications open at
        ' entry.
        Dim officeApps As List(Of IOfficeApplication) = OfficeAppFinder.GetCurrentSessionOfficeApps()
        Try
            ' An exception from any application ends the whole loop, so later applications are
            ' left to the kill pass below.
            CloseAppDocuments(officeApps)
        Catch
            Log.[Error]("Failed to quit Office applications")
        End Try
        Log.Info("Killing all Office processes but current")
        OfficeProcessesKiller.KillAll(True, False)
        If Not killCurrentAppToo Then Return

        Try
            QuitCurrentApplication()
        Catch
            Log.[Error]("Failed to quit current Office application")
        End Try
        Log.Info("Killing all remaining Office processes")
        OfficeProcessesKiller.KillAll(True, True)
    End Sub

    Private Shared Sub CloseAppDocuments(ByVal officeApps As List(Of IOfficeApplication))
        ' Read once, before the loop, so every application compares its documents against the same
        ' preserved document.
        Dim documentToPreserve = GetDocumentToPreserve()
        For Each officeApp As IOfficeApplication In officeApps
            If OfficeAppTypeFinder.CurrentAppType <> officeApp.ApplicationType Then
                officeApp.Quit()
                Continue For
            End If

            CloseAllDocumentsButOne(officeApp, documentToPreserve)
        Next
    End Sub

    Private Shared Function GetDocumentToPreserve() As IOfficeDocumentWrapper
        Return OfficeApplicationFactory.GetCurrentApplication().GetActiveDocument()
    End Function

    Private Shared Sub QuitCurrentApplication()
        OfficeApplicationFactory.GetCurrentApplication().Quit()
    End Sub

    Private Shared Sub CloseAllDocumentsButOne(ByVal officeApp As IOfficeApplication, ByVal documentToPreserve As IOfficeDocumentWrapper)
        ' ToList takes a snapshot first, so closing documents does not change the collection while
        ' it is being enumerated.
        For Each document As IOfficeDocumentWrapper In officeApp.GetDocuments().ToList().Where(Function(w) Not IsSame(w, documentToPreserve))
            document.CloseIfSaved()
        Next
    End Sub

    Private Shared Function IsSame(ByVal document As IOfficeDocumentWrapper, ByVal documentToPreserve As IOfficeDocumentWrapper) As Boolean
        ' Without an active document nothing matches, so every document of the current-type
        ' application is offered for closing.
        If documentToPreserve Is Nothing Then Return False
        Return document.FullName = documentToPreserve.FullName
    End Function

End Class
End Namespace
