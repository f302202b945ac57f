' Lets the user edit the keytip of the LorviLin ribbon tab through a validated input box. The
' repository's current keytip is shown as the starting value, and the validation rule rejects
' input longer than three characters. A confirmed value is written back through the repository,
' which also saves it to the user shortcuts file; cancelling leaves the stored keytip untouched.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.UI.Validation
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Input

Namespace Tools.ShortCuts
    Public Class LorviLinTabKeytipConfiguration : Implements ILorviLinTabKeytipConfiguration
        Private ReadOnly _shortCutsRepository As ShortCutsRepository

        Public Sub New(shortCutsRepository As ShortCutsRepository)
            _shortCutsRepository = shortCutsRepository
        End Sub

        Public Sub SetLorviLinTabKeytip() Implements ILorviLinTabKeytipConfiguration.SetLorviLinTabKeytip
            Dim maxLength As Integer = 3
            ' The localized message is formatted with the same limit of 3 that the rule enforces,
            ' so the error text matches the check.
            Dim maxLengthErrorMessage = String.Format(Messages.Instance.Common.Shortcuts.LorviLinTabKeytipConfigurationErrorMessage, maxLength)
            Dim lorviLinTabKeytipValidationRuleSet = New TextValidationRuleSet(
                New MaximumLengthRule(maxLength, maxLengthErrorMessage)
            )

            Dim input = InputBox.CreateFrom(
                Messages.Instance.Common.Shortcuts.LorviLinTabKeytipConfigurationName,
                Messages.Instance.Common.Shortcuts.LorviLinTabKeytipConfigurationDescription,
                lorviLinTabKeytipValidationRuleSet,
                _shortCutsRepository.GetLorviLinTabKeytip(),
                0,
                Nothing
            )

            input.SaferShowDialogWithOwner(Nothing)

            If input.Canceled Then
                Return
            End If

            Dim lorviLinTabKeytip = input.Input
            _shortCutsRepository.SetLorviLinTabKeytip(lorviLinTabKeytip)
        End Sub
    End Class

End Namespace
