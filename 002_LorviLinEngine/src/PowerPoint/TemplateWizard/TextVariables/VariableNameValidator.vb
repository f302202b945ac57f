Namespace PowerPoint.TemplateWizard.TextVariables
    ''' <summary>
    ''' A variable or member name must be usable inside a text part such as "&lt;#Client.Name,x#&gt;":
    ''' not empty, and none of the characters the markup gives a meaning to, nor white space.
    ''' </summary>
    Public NotInheritable Class VariableNameValidator
        Private Shared ReadOnly ReservedCharacters As Char() = {"<"c, ">"c, "#"c, ","c, "."c, "="c}

        Private Sub New()
        End Sub

        Public Shared Function IsValidName(name As String) As Boolean
            If String.IsNullOrWhiteSpace(name) Then Return False
            Return Not name.Any(Function(c) ReservedCharacters.Contains(c) OrElse Char.IsWhiteSpace(c))
        End Function
    End Class
End Namespace
