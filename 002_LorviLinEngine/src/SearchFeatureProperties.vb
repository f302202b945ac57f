' Holds a search feature's name, quick access key and requirements, and wraps the given action in
' a command that also records a stats event with the feature's name.
Imports LorviLin.Engine.Tools.UI.Validation.Requirements
Imports LorviLin.Engine.Tools.LorviLinTheme
Imports LorviLin.Stats.Tracking

Public Class SearchFeatureProperties
    Public Sub New(ByVal name As String, ByVal quickAccessKey As String, ByVal action As Action, ByVal requirementsSequence As RequirementsSequence)
        Me.Name = name
        Me.Command = New Commands.ActionCommand(
                Sub()
                    action.Invoke()
                    ' Tracking runs after the action returns, so an exception from the action
                    ' skips it.
                    StatsTracker.TrackSingleAction(LorviLinActions.SearchBarInternalPOC,
                                                   New SingleMetadata($"featureName: {name}"))
                End Sub, True, name)
        Me.RequirementsSequence = requirementsSequence
        Me.QuickAccessKey = quickAccessKey
    End Sub

    Public Property Name As String
    Public Property Command As Commands.ActionCommand
    Public Property RequirementsSequence As RequirementsSequence
    Public Property QuickAccessKey As String
End Class
