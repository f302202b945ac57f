' Wraps an IFixer for display, exposing its name, description, apply label and three commands. The
' focus and unfocus commands call Show and Hide on the fixer's Focuser. The fix command gets a
' callback that executes FocusCommand.
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.UI.Commands

Namespace PowerpointToolbox.SlideCheck.UI.ViewModel
    Public Class FixerViewModel
        Inherits NotifyPropertyChangedBase

        Public ReadOnly Property FixCommand As FixCommand
        Public ReadOnly Property Name As String
        Public ReadOnly Property Description As String
        ''' <summary>
        ''' The button label is the shared localized Apply text, the same for every fixer.
        ''' </summary>
        Public ReadOnly Property FixButton As String = Common.Language.Messages.Common2.Apply
        Public ReadOnly Property FocusCommand As ICommand
        Public ReadOnly Property UnfocusCommand As ICommand

        ''' <summary>
        ''' The public constructor uses the fixer's Context as both Name and Description. Derived
        ''' classes can pass a separate long description.
        ''' </summary>
        Public Sub New(fixer As IFixer, invalidComObjecthandler As IInvalidComObjectHandler)
            Me.New(fixer, fixer.Context, invalidComObjecthandler)
        End Sub

        Protected Sub New(fixer As IFixer, longName As String, invalidComObjecthandler As IInvalidComObjectHandler)
            Name = fixer.Context
            Description = longName

            ' Each lambda reads fixer.Focuser when the command runs, not at construction. Both
            ' commands report COM failures to the same handler.
            FocusCommand = New FocusCommand(Sub() fixer.Focuser.Show(), invalidComObjecthandler)
            UnfocusCommand = New FocusCommand(Sub() fixer.Focuser.Hide(), invalidComObjecthandler)
            ' The callback reads FocusCommand when it is invoked, so it runs the same Show action
            ' as the focus command.
            FixCommand = New FixCommand(fixer, invalidComObjecthandler, Sub() FocusCommand.Execute(Nothing))
        End Sub

    End Class
End Namespace
