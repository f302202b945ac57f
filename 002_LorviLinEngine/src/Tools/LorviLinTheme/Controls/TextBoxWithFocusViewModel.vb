' TextBoxViewModel that uses AlwaysValid when no validator is given and starts with empty text by
' default. It passes False as the base constructor's last argument and sets
' ShouldFocusAndSelectTextBox to True once the base is built.
Namespace Tools.LorviLinTheme.Controls
    Public Class TextBoxWithFocusViewModel
        Inherits TextBoxViewModel

        Public Sub New(Optional dataValidation As Validation.IDataValidation = Nothing,
                       Optional startValue As String = "",
                       Optional label As String = Nothing,
                       Optional maxTextLength As Integer = 0)
            MyBase.New(If(dataValidation, New Validation.AlwaysValid()), startValue, label, maxTextLength, False)

            ShouldFocusAndSelectTextBox = True
        End Sub

    End Class
End Namespace
