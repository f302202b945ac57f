' Single-input dialog made of a view model and a window. The CreateFrom overloads build the text
' box view model, either without validation or with a rule set wrapped in SingleDataValidation.
' Both overloads then go through a private overload that creates the view model and the window.
' After the dialog closes, callers read Canceled and Input from the window, and both are passed
' through from the view model.
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.Validation

Namespace Tools.LorviLinTheme.Windows.Input
    Public Class InputBoxViewModel
        Inherits BaseWindowWithValidationViewModel

        Public ReadOnly Property Title As String

        Public ReadOnly Property Text As String

        Public ReadOnly Property ActionButtonLabel As String

        Public Property InputField As Tools.LorviLinTheme.Controls.TextBoxWithFocusViewModel

        ''' <summary>
        ''' Reads the field's current text at the time of the call, so after closing it holds
        ''' whatever was last typed.
        ''' </summary>
        Public ReadOnly Property Input As String
            Get
                Return Me.InputField.Text()
            End Get
        End Property

        Public Sub New(title As String, text As String, input As Tools.LorviLinTheme.Controls.TextBoxWithFocusViewModel, Optional actionButtonLabel As String = Nothing)
            Me.Title = title
            Me.Text = text
            Me.InputField = input
            Me.ActionButtonLabel = If( _
                actionButtonLabel,
                LorviLin.Common.Language.Messages.Common2.Ok
            )

            AddHandlers()
        End Sub

        Private Sub AddHandlers()
            HookOnErrorsChangedEvent(Me.InputField)
        End Sub

        Protected Overrides Sub ValidateAllFields()
            Me.InputField.Validate(Nothing)
        End Sub

        Public Overrides ReadOnly Property HasErrors As Boolean
            Get
                Return Me.InputField.HasErrors
            End Get
        End Property
    End Class

    Public Class InputBox

        Private ReadOnly Property ViewModel As InputBoxViewModel

        Public ReadOnly Property Canceled As Boolean
            Get
                Return Me.ViewModel.Canceled()
            End Get
        End Property

        Public ReadOnly Property Input As String
            Get
                Return Me.ViewModel.Input()
            End Get
        End Property

        ''' <summary>
        ''' Passes Nothing as the validation, so this dialog never blocks confirmation. The start
        ''' value and maximum length are passed straight to the text box view model.
        ''' </summary>
        Public Shared Function CreateFrom(ByVal title As String, ByVal description As String, Optional startValue As String = "", Optional maxTextLength As Integer = 0, Optional actionButtonLabel As String = Nothing) As InputBox
            Dim textBoxWithFocusVM = New Controls.TextBoxWithFocusViewModel(Nothing, startValue, Nothing, maxTextLength)

            Return CreateFrom(title, description, textBoxWithFocusVM, actionButtonLabel)
        End Function

        Public Shared Function CreateFrom(ByVal title As String, ByVal description As String, validationRules As ITextValidationRuleSet, Optional startValue As String = "", Optional maxTextLength As Integer = 0, Optional actionButtonLabel As String = Nothing) As InputBox

            ' The rule set is wrapped in a single-field validation object, which the text box uses
            ' when Validate is called.
            Dim validation As New Tools.LorviLinTheme.Controls.Validation.SingleDataValidation(validationRules)
            Dim textBoxWithFocusVM = New Controls.TextBoxWithFocusViewModel(validation, startValue, Nothing, maxTextLength)

            Return CreateFrom(title, description, textBoxWithFocusVM, actionButtonLabel)
        End Function

        ''' <summary>
        ''' Shared final step for both public overloads.
        ''' </summary>
        Private Shared Function CreateFrom(ByVal title As String, ByVal description As String, textBoxWithFocusVM As Tools.LorviLinTheme.Controls.TextBoxWithFocusViewModel, actionButtonLabel As String) As InputBox

            Dim vm = New InputBoxViewModel(title, description, textBoxWithFocusVM, actionButtonLabel)
            Return New InputBox(vm)
        End Function

        Public Sub New(viewModel As InputBoxViewModel)
            InitializeComponent()

            Me.DataContext = viewModel
            ' Kept as a typed reference next to DataContext, so Canceled and Input can read it
            ' without a cast.
            Me.ViewModel = viewModel
        End Sub
    End Class
End Namespace
