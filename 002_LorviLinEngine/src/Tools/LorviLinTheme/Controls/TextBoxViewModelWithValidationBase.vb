' Abstract base for text-box view models that validate through an IDataValidation. Subclasses
' supply Text. This class stores the optional label and maximum length given at construction, then
' calls the inherited HookOnErrorsChangedEvent after both are set.
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls.Validation

Namespace Tools.LorviLinTheme.Controls
    Public MustInherit Class TextBoxViewModelWithValidationBase
        Inherits BaseViewModelWithValidation


        Public MustOverride Property Text As String

        Public ReadOnly Property Label As String

        Public ReadOnly Property HasLabel As Boolean
            Get
                ' Both Nothing and an empty label count as no label.
                Return Not String.IsNullOrEmpty(Label)
            End Get
        End Property

        Public ReadOnly Property MaxTextLength As Integer




        Public Sub New(dataValidation As IDataValidation, Optional label As String = Nothing, Optional maxTextLength As Integer = 0)
            MyBase.New(dataValidation)

            _Label = label
            _MaxTextLength = maxTextLength

            HookOnErrorsChangedEvent()
        End Sub
    End Class
End Namespace
