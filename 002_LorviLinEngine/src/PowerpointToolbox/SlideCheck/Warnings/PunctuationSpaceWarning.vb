' Represents one punctuation-spacing problem found at a text location on a slide, and bundles a
' single fixer with a localized explanation. The constructor gives the fixer this location, the
' locations of the other warnings in the same shape, and the desired spacing before and after the
' mark. The explanation is built from the trimmed location text: GetRuleMessage picks a rule
' template, PunctuationName supplies the mark's name, and PunctuationContext formats both with a
' language phrase. The focuser is taken from the single fixer.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Focusers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Warnings
    Class PunctuationSpaceWarning
        Implements IWarning(Of ITextLocation)

        Public ReadOnly Property Location As ITextLocation Implements IWarning(Of ITextLocation).Location
        ''' <summary>
        ''' After construction this list holds exactly one fixer, and the Focuser property depends
        ''' on that count.
        ''' </summary>
        Public ReadOnly Property Fixers As List(Of IFixer) Implements IWarning(Of ITextLocation).Fixers
        Public ReadOnly Property ExtendedContext As String Implements IWarning(Of ITextLocation).ExtendedContext
        Public ReadOnly Property Type As String = Common.Language.Messages.PowerPoint.SlideCheck.WarningType.PunctuationSpace Implements IWarning(Of ITextLocation).Type
        Public ReadOnly Property Context As String Implements IWarning(Of ITextLocation).Context
        Public ReadOnly Property Description As String = Common.Language.Messages.PowerPoint.SlideCheck.Description.PunctuationSpacing Implements IWarning(Of ITextLocation).Description


        ''' <summary>
        ''' The trimmed location text must be exactly one of the eight recognized marks; otherwise
        ''' building the context throws. The Select below is deferred, so the fixer receives a lazy
        ''' projection of the sibling warnings' locations rather than a built list.
        ''' </summary>
        Public Sub New(location As ITextLocation, ruleLanguage As SupportedProofingLanguage, warningsInsideSameShape As IEnumerable(Of IWarning(Of ITextLocation)),
                       before As PunctuationSpaceFixerOption,
                       after As PunctuationSpaceFixerOption)
            _Location = location
            _Fixers = New List(Of IFixer) From {
                New PunctuationSpaceFixer(location, warningsInsideSameShape.Select(Function(w) w.Location), before, after)
            }
            ' Trim removes the surrounding spaces, so a location reading " ; " becomes ";" for
            ' both lookups.
            _Context = PunctuationContext(ruleLanguage, location.Text.Trim())
        End Sub

        ''' <summary>
        ''' The tests run in a fixed order: comma or closing parenthesis, then full stop, then ? ! :
        ''' ;, and finally opening parenthesis. So text containing both "(" and "," gets the comma
        ''' rule. Only ? ! : ; depend on the language: in French they need one space before and
        ''' after, and in other languages no space before.
        ''' </summary>
        Private Shared Function GetRuleMessage(ruleLanguage As SupportedProofingLanguage, punctuation As String) As String
            If punctuation.Contains(",") OrElse punctuation.Contains(")") Then
                Return Common.Language.Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.RuleNoSpaceBeforeOneSpaceAfter
            End If
            If punctuation.Contains(".") Then
                Return Common.Language.Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.RuleNoSpaceBeforeOneSpaceAfter
            End If
            If punctuation.Contains("?") OrElse punctuation.Contains("!") OrElse punctuation.Contains(":") OrElse punctuation.Contains(";") Then
                If ruleLanguage = SupportedProofingLanguage.French Then Return Common.Language.Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.RuleOneSpaceBeforeOneSpaceAfter
                Return Common.Language.Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.RuleNoSpaceBeforeOneSpaceAfter
            End If
            If punctuation.Contains("(") Then
                Return Common.Language.Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.RuleOneSpaceBeforeNoSpaceAfter
            End If
            Throw New Exception("PunctuationContext: No punctuation found")
        End Function

        ''' <summary>
        ''' Unlike GetRuleMessage, this compares for equality, so the whole string must be a single
        ''' mark. For example, "::" passes the rule lookup but throws here.
        ''' </summary>
        Private Shared Function PunctuationName(punctuation As String) As String
            If punctuation = "," Then Return Common.Language.Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.Comma
            If punctuation = "." Then Return Common.Language.Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.FullStop
            If punctuation = "(" Then Return Common.Language.Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.OpeningParenthesis
            If punctuation = ")" Then Return Common.Language.Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.ClosingParenthesis
            If punctuation = "?" Then Return Common.Language.Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.QuestionMark
            If punctuation = "!" Then Return Common.Language.Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.ExclamationMark
            If punctuation = ":" Then Return Common.Language.Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.Colon
            If punctuation = ";" Then Return Common.Language.Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.SemiColon
            Throw New Exception("PunctuationContext: No punctuation found")
        End Function

        Private Shared Function PunctuationContext(proofingLanguage As SupportedProofingLanguage, punctuation As String) As String
            Dim message As String = GetRuleMessage(proofingLanguage, punctuation)
            ' If the template resource is empty, the context stays blank instead of being
            ' formatted.
            If String.IsNullOrEmpty(message) Then Return String.Empty
            ' The template receives the mark's name as argument 0 and the French or English phrase
            ' as argument 1. For example, ";" with French fills the one-space-before rule with the
            ' semicolon's name and the French phrase.
            Return String.Format(
                message,
                PunctuationName(punctuation),
                If(
                    proofingLanguage = SupportedProofingLanguage.French,
                    Common.Language.Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.InFrench,
                    Common.Language.Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.InEnglish
                )
            )
        End Function


        Public ReadOnly Property Focuser As IFocuser Implements IWarning(Of ITextLocation).Focuser
            Get
                ' Single throws unless the list holds exactly one fixer.
                Return Fixers.Single().Focuser
            End Get
        End Property

    End Class
End Namespace
