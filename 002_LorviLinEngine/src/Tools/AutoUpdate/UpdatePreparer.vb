' Chooses which update to use from the injected update finders. GetUpdateCandidate asks each
' finder, keeps the highest version and lets local network updates win ties, optionally limited to
' web finders. GetUpdateToDownload also stamps the last check date in system state. Unless told
' otherwise, it drops candidates that are not newer than the current add-in DLL.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.AutoUpdate.WebUpdate

Namespace Tools.AutoUpdate
Public Class UpdatePreparer
    Private ReadOnly _updateFinders As IEnumerable(Of IUpdateFinder)

    Public Sub New(ByVal updateFinders As IEnumerable(Of IUpdateFinder))
        _updateFinders = updateFinders
    End Sub

    Public Function GetUpdateToDownload(Optional ByVal evenIfOlderOrSameVersion As Boolean = False, Optional ByVal webOnly As Boolean = False) As IUpdate
        ' The check time is recorded even when no update is returned.
        SetDateOfLastCheckForBinaryUpdates(DateTime.Now)

        Dim update = GetUpdateCandidate(webOnly)
        If update Is Nothing Then
            Log.Info("no update to download")
            Return Nothing
        End If

        Dim updateVersion = update.Version
        Dim currentVersion = CommonTools.GetCurrentAddinDllVersion()
        Dim tCurrentVersion = New Version(currentVersion)

        Log.Info($"Current version is {currentVersion}; latest version available is {updateVersion}.")
        If Not evenIfOlderOrSameVersion AndAlso updateVersion <= tCurrentVersion Then
            Log.Info("Current version is up to date")
            Return Nothing
        End If

        Return update
    End Function

    Public Shared Sub SetDateOfLastCheckForBinaryUpdates(ByVal [date] As Date)
        Config.LocalSettings.SystemState.Instance.LastCheckForBinaryUpdates = [date]
    End Sub

    Public Function GetUpdateCandidate(ByVal webOnly As Boolean) As IUpdate
        ' LocalUpdatesHaveHigherPriority comes into play when 2 updates with the same version are present
        Return _updateFinders _
            .Where(Function(updateFinder) Not webOnly OrElse TypeOf updateFinder Is WebUpdateFinder) _
            .Select(Function(finder) finder.GetUpdateToDownloadOrNothing()) _
            .Where(Function(update) update IsNot Nothing) _
            .OrderByDescending(Function(update) update.Version) _
            .ThenByDescending(AddressOf LocalUpdatesHaveHigherPriority) _
            .FirstOrDefault()
    End Function

    Private Shared Function LocalUpdatesHaveHigherPriority(ByVal update As IUpdate) As Integer
        If TypeOf update Is WebUpdate.WebUpdate Then
            Return 0
        ElseIf TypeOf update Is LocalNetworkUpdate.Update Then
            Return 1
        Else
            ' Update types other than these two raise ArgumentException when they are ranked.
            Throw New ArgumentException("Unexpected type of Update")
        End If
    End Function
End Class
End Namespace
