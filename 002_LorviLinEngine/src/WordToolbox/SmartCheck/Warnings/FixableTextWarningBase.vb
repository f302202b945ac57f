Imports LorviLin.Common.Language
Imports LorviLin.Engine.WordToolbox.SmartCheck.UI

Namespace WordToolbox.SmartCheck.Warnings
    ''' <summary>
    ''' Base for warnings with a single replacement text, which subclasses compute through
    ''' ComputeCorrectText into CorrectText.
    ''' </summary>
    Public MustInherit Class FixableTextWarningBase
        Inherits TextWarningBase

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="check">Checker instance that produces the warning</param>
        ''' <param name="rng">Active document range where to place the cursor if the user wants to see the issue</param>
        Friend Sub New(check As IChecker, rng As WordRangeWrapper)
            MyBase.New(check, rng)
        End Sub

        ''' <inheritdoc />
        Friend Overrides Sub Fix(fixParameters As Object)
            ' The document text is replaced only on ErrorDetected. NoError or UnexpectedBehaviour
            ' are stored as the status and the document is left unchanged.
            Dim computedRes = ComputeCorrectText()

            If computedRes = CheckResult.ErrorDetected Then
                ' Replace the current text with the correct one
                RangeWrapper.Text = CorrectText

                ' Once replaced, the warning counts as solved.
                _Status = CheckResult.NoError
            Else
                _Status = computedRes
            End If

            ' Update of the current text with context (because it may have moved due to the replace
            UpdateContext()

            ' Update context of the correct text
            UpdateCorrectTextContext()
        End Sub

        ''' <summary>
        ''' Correct the current context, and return a message if an error had occured while correcting the text.
        ''' </summary>
        Protected Sub UpdateCorrectTextContext()
            ' This reads Status, so Fix must set _Status before calling it. With
            ' UnexpectedBehaviour, CorrectText may be unset, so a message is shown instead.
            If Status = CheckResult.UnexpectedBehaviour Then
                _correctTextWithContext = Messages.Instance.SmartCheck.ErrorInCorrectText
            Else
                _correctTextWithContext = RangeWrapper.GetContext(CorrectText)
            End If
        End Sub

        Private _correctTextWithContext As String

        ''' <inheritdoc />
        Friend Overrides ReadOnly Property CorrectTextWithContext As String
            Get
                Return _correctTextWithContext
            End Get
        End Property

        ''' <inheritdoc />
        Friend Overrides ReadOnly Property Category As String
            Get
                ' The category is the checker name, so all warnings of one checker are grouped
                ' together.
                Return Name
            End Get
        End Property

        ''' <inheritdoc />
        Friend Overrides ReadOnly Property Status As CheckResult
            Get
                Return _Status
            End Get
        End Property

        ''' <inheritdoc />
        Friend Overrides Function CreateViewModel(ByVal cat As CategoryViewModel) As WarningViewModel
            Return New WarningViewModel(Me, cat)
        End Function
    End Class
End Namespace
