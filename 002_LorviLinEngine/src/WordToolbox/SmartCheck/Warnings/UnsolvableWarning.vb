' Represents a warning that cannot be fixed. It stores the checker and the range, is filed under
' the "others" category, and its view model hides and disables the fix button. Fix,
' ComputeCorrectText, CorrectTextWithContext and Status all throw NotSupportedException, so
' callers must not use them on this type.
Imports LorviLin.Engine.WordToolbox.SmartCheck.UI

Namespace WordToolbox.SmartCheck.Warnings
    ''' <summary>
    ''' Warning that has no fix available
    ''' </summary>
    Friend Class UnsolvableWarning
        Inherits TextWarningBase

        ''' <inheritdoc />
        Public Sub New(check As IChecker, rng As WordRangeWrapper)
            ' UpdateContext is not called here, so CurrentTextWithContext stays empty until a
            ' subclass calls it.
            MyBase.New(check, rng)

        End Sub

        ''' <inheritdoc />
        Friend Overrides Sub Fix(fixParameters As Object)
            Throw New NotSupportedException
        End Sub

        ''' <inheritdoc />
        Protected Overrides Function ComputeCorrectText() As CheckResult
            Throw New NotSupportedException
        End Function

        ''' <inheritdoc />
        Friend Overrides ReadOnly Property Category As String
            Get
                Return Common.Language.Messages.Instance.SmartCheck.UI.CategoryOthers
            End Get
        End Property

        ''' <inheritdoc />
        Friend Overrides ReadOnly Property CorrectTextWithContext As String
            Get
                Throw New NotSupportedException
            End Get
        End Property

        ''' <inheritdoc />
        Friend Overrides Function CreateViewModel(ByVal cat As CategoryViewModel) As WarningViewModel
            Return New UnsolvableWarningViewModel(Me, cat)
        End Function

        ''' <inheritdoc />
        Friend Overrides ReadOnly Property Status As CheckResult
            Get
                ' Code that reads Status on every warning must exclude this type.
                Throw New NotSupportedException
            End Get
        End Property
    End Class
End Namespace
