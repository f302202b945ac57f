' Checks a footer script in two stages. A scan first verifies that <% and %> tags are balanced and
' never nested. Only when that passes is a FooterWrapper built from the presentation with the
' script and asked to validate the footers. The result of the first failing stage is returned.
Imports System.Windows.Controls
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace Tools.UI.Validation

    ''' <summary>
    ''' Validate footer script
    ''' </summary>
    Friend Class FooterScriptIsValid
        Implements IValidationRule

        Private ReadOnly _presentationAsTocItem As IPresentationAsTocItem
        Public Sub New(presentationAsTocItem As IPresentationAsTocItem)
            _presentationAsTocItem = presentationAsTocItem
        End Sub

        ''' <inheritdoc />
        Public Function Validate(text As String) As ValidationResult _
            Implements IValidationRule.Validate

            Dim syntaxValidationResult = GetSyntaxValidationResult(text)

            If Not syntaxValidationResult.IsValid Then
                Return syntaxValidationResult
            End If

            Dim runValidationResult = GetFooterShapesExistValidationResult(text)
            If Not runValidationResult.IsValid Then
                Return runValidationResult
            End If

            Return ValidationResult.ValidResult

        End Function

        Private Shared Function GetSyntaxValidationResult(script As String) As ValidationResult

            ' Counts the tags that are currently open; at every step it may only be 0 or 1.
            Dim nbOpenningTags = 0

            Dim i As Integer = 0
            ' Each step compares two characters, and a matched tag moves i by 2 so its characters
            ' are not read again. For "<% a %>" the count goes to 1 and then to 0, so the script
            ' passes. "<%<%" reaches 2 and a lone "%>" reaches -1, and both fail at once.
            While i < script.Length - 1
                Dim hasAJumped As Boolean = False
                If script.Substring(i, "<%".Length) = "<%" Then
                    nbOpenningTags += 1
                    hasAJumped = True
                ElseIf script.Substring(i, "%>".Length) = "%>" Then
                    nbOpenningTags -= 1
                    hasAJumped = True
                End If

                Select Case nbOpenningTags
                    Case > 1, < 0
                        Return New ValidationResult(False, Messages.PowerPoint.Toc.Footers.FooterContainsAnError)
                End Select

                i += If(hasAJumped, 2, 1)
            End While

            ' An unclosed tag, as in "<% x", ends with a count of 1 and gets its own message.
            If nbOpenningTags = 1 Then
                Return New ValidationResult(False, Messages.PowerPoint.Toc.Footers.MissingClosingTag)
            End If

            Return ValidationResult.ValidResult

        End Function


        Private Function GetFooterShapesExistValidationResult(script As String) As ValidationResult

            Dim wrapper = FooterWrapper.BuildFromPresWithGivenScript(_presentationAsTocItem.Pres, script)
            Return wrapper.ValidateFooters(_presentationAsTocItem)

        End Function

    End Class

End Namespace
