' Wraps a search feature for display by copying its name and quick access key and exposing a
' command that checks the feature's requirements before running the feature's own command.
' CannotBeExecuted records whether any requirement failed when the wrapper was built.
Imports System.Windows.Input
Imports LorviLin.Engine.Tools.UI.Validation.Requirements
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace SearchBar
Public Class SearchFeatureViewModel
    Public Sub New(ByVal searchFeature As ISearchFeature)
        Me._SearchFeature = searchFeature
        Name = searchFeature.SearchFeatureProperties.Name
        QuickAccessKey = searchFeature.SearchFeatureProperties.QuickAccessKey
        Command = New ActionCommand(
                Sub()
                    ' Requirements are checked again on every execution, so a requirement that
                    ' failed at construction can pass later.
                    Dim failingRequirement As IRequirement = searchFeature.SearchFeatureProperties.RequirementsSequence.GetFirstFailingRequirement()

                    If failingRequirement IsNot Nothing Then

                        ' Only the first failing requirement's callback runs, and the feature's
                        ' command is skipped.
                        failingRequirement.FailedCallback()
                    Else
                        searchFeature.SearchFeatureProperties.Command.Execute(Nothing)
                    End If
                End Sub, True, $"{searchFeature.SearchFeatureProperties.Name} command")

        ' This is set once here, so it does not follow later changes in the requirements, unlike
        ' the check inside Command.
        Me.CannotBeExecuted = searchFeature.SearchFeatureProperties.RequirementsSequence.GetFirstFailingRequirement() IsNot Nothing
    End Sub

    Public Property Name As String
    Public Property QuickAccessKey As String
    Public Property Command As ICommand
    Public ReadOnly Property SearchFeature As ISearchFeature
    Public Property CannotBeExecuted As Boolean = True
End Class
End Namespace
