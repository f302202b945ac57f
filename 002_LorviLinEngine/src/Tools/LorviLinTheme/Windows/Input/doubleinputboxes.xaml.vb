' View model and window for a dialog with two text inputs. Both inputs are hooked so that their
' error changes raise HasErrors notifications. Confirming validates both inputs, and HasErrors is
' true when either one has errors. The window binds to the view model and sets its owner from the
' engine's main window handle.
Imports System.Windows
Imports LorviLin.Engine.Tools.Extensions

Namespace Tools.LorviLinTheme.Windows.Input

    Public Class DoubleInputBoxesViewModel
        Inherits BaseWindowWithValidationViewModel

        Public ReadOnly Property Title As String
        Public ReadOnly Property Subtitle As String
        Public ReadOnly Property Text As String
        Public ReadOnly Property ActionButtonLabel As String
        Public ReadOnly Property Input1 As Tools.LorviLinTheme.Controls.TextBoxWithFocusViewModel
        Public ReadOnly Property Input2 As Tools.LorviLinTheme.Controls.TextBoxViewModel

        Public Sub New(title As String, subtitle As String, text As String, input1 As Tools.LorviLinTheme.Controls.TextBoxWithFocusViewModel, input2 As Tools.LorviLinTheme.Controls.TextBoxViewModel, Optional actionButtonLabel As String = Nothing)
            Me.Title = title
            Me.Subtitle = subtitle
            Me.Text = text
            Me.Input1 = input1
            Me.Input2 = input2
            ' Falls back to the common Ok text only when the label is Nothing; an empty string is
            ' kept as given.
            Me.ActionButtonLabel = If( _
                actionButtonLabel,
                LorviLin.Common.Language.Messages.Common2.Ok
            )

            AddHandlers()
        End Sub

        Private Sub AddHandlers()
            HookOnErrorsChangedEvent(Input1)
            HookOnErrorsChangedEvent(Input2)
        End Sub


        Protected Overrides Sub ValidateAllFields()
            ' Both inputs are validated, so errors show on the second field even when the first
            ' one fails.
            Input1.Validate(Nothing)
            Input2.Validate(Nothing)
        End Sub

        Public Overrides ReadOnly Property HasErrors As Boolean
            Get
                Return Input1.HasErrors OrElse Input2.HasErrors
            End Get
        End Property

        ''' <summary>
        ''' True when at least one of the inputs has a label.
        ''' </summary>
        Public ReadOnly Property ShowLabels As Boolean
            Get
                Return Input1.HasLabel OrElse Input2.HasLabel
            End Get
        End Property
    End Class

    Public Class DoubleInputBoxes

        Public Sub New(viewModel As DoubleInputBoxesViewModel)
            InitializeComponent()

            Me.DataContext = viewModel
            ' The engine supplies the main window handle as a number, which is wrapped in an
            ' IntPtr to make that window the dialog's owner.
            Me.SetOwner(New IntPtr(Engine.Instance.GetMainWindowHandle()))
        End Sub
    End Class

End Namespace
