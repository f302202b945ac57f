Namespace PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.Variables
    ''' <summary>
    ''' Base of the builders that turn a part of a CV into the text of one variable.
    ''' </summary>
    Public MustInherit Class StringVariableBuilder
        ''' <summary>
        ''' One line per non-empty text, in the given order; "" when there is none.
        ''' </summary>
        Protected Shared Function Build(lines As IEnumerable(Of String)) As String
            Return String.Join(Environment.NewLine, lines.Where(Function(line) Not String.IsNullOrWhiteSpace(line)))
        End Function

        ''' <summary>
        ''' The texts in the preferred language that are not empty, joined by the separator.
        ''' </summary>
        Protected Shared Function JoinTexts(separator As String, preferedLanguage As String, ParamArray texts As CV.IMultiLanguageString()) As String
            Return String.Join(separator, texts.Where(Function(text) text IsNot Nothing).
                Select(Function(text) text.ToString(preferedLanguage)).
                Where(Function(text) Not String.IsNullOrEmpty(text)))
        End Function
    End Class
End Namespace
