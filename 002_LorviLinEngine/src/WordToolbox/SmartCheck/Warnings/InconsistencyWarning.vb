Imports LorviLin.Common.Language
Imports LorviLin.Engine.WordToolbox.SmartCheck.UI

Namespace WordToolbox.SmartCheck.Warnings
    ''' <summary>
    ''' Inconsistency warning, which means the user is prompted with several fix buttons (not a single one)
    ''' </summary>
    Friend MustInherit Class InconsistencyWarning
        Inherits FixableTextWarningBase

        Friend Sub New(check As IChecker, rng As WordRangeWrapper, fixParam As Object)
            MyBase.New(check, rng)
            ' The parameter is kept on the warning for its fix. The view model only forwards
            ' parameters that are not Nothing.
            Me.FixParameter = fixParam
        End Sub

        ''' <inheritdoc />
        Friend Overrides Function CreateViewModel(cat As CategoryViewModel) As WarningViewModel
            Return New InconsistencyWarningViewModel(Me, cat)
        End Function
    End Class
End Namespace
