' Tracks which onboarding features have already been shown by reading and rewriting a list of
' feature timestamps kept in system state.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Config.LocalSettings

Namespace Onboarding.Infra
    Public Class ShownOnboardingService
        Implements IShownOnboardingService


        Private ReadOnly _systemState As ISystemState

        Public Sub New(systemState As ISystemState)
            _systemState = systemState
        End Sub

        Public Function HasToBeShown(featureName As String) As Boolean Implements IShownOnboardingService.HasToBeShown
            Dim featureTimestamps = _systemState.AlreadyShownAssistantWindows.ToList()
            ' Matches by exact, case-sensitive string equality on FeatureName; any matching entry,
            ' whatever its timestamp, counts as shown.
            Return Not featureTimestamps.Any(Function(ft) ft.FeatureName = featureName)
        End Function

        Public Sub MarkAsShown(featureName As String) Implements IShownOnboardingService.MarkAsShown
            ' Builds a new read-only list from the stored entries plus one entry stamped with the
            ' current UTC time, then assigns it back. After this, HasToBeShown returns False for
            ' that name.
            _systemState.AlreadyShownAssistantWindows = New Collections.ObjectModel.ReadOnlyCollection(Of Activation.FeatureTimestamp)(_systemState.AlreadyShownAssistantWindows.Union(New Activation.FeatureTimestamp(featureName, DateTime.UtcNow).Yield()).ToList())
        End Sub
    End Class
End Namespace
