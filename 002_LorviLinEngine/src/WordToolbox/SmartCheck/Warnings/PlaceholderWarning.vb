Imports LorviLin.Engine.WordToolbox.SmartCheck.UI
Imports LorviLin.Common.Language

Namespace WordToolbox.SmartCheck.Warnings
    ''' <summary>
    ''' Warning that represents a detected placeholder
    ''' </summary>
    Friend Class PlaceholderWarning
        Inherits UnsolvableWarning
        ''' <summary>
        ''' Warning that represents a detected placeholder
        ''' </summary>
        ''' <param name="check">Checker concerned by the warning instanciation</param>
        ''' <param name="rng">Range where the error concerning the warning occured</param>
        Public Sub New(check As IChecker, rng As WordRangeWrapper)
            MyBase.New(check, rng)
            ' The displayed text is read once here because the base constructor does not call
            ' UpdateContext, and this warning is never fixed, so it is never refreshed.
            UpdateContext()
        End Sub

        ''' <summary>
        ''' Name of the category the warning is classified into
        ''' </summary>
        Friend Overrides ReadOnly Property Category As String
            Get
                ' This replaces the "others" category of UnsolvableWarning, so placeholder
                ' warnings are grouped under the checker's own name.
                Return Checker.GetName()
            End Get
        End Property

        ''' <summary>
        ''' Create a view model for the current warning
        ''' </summary>
        ''' <param name="cat">The category view model the view model will belongs to</param>
        ''' <returns>The view model for the current warning</returns>
        Friend Overrides Function CreateViewModel(cat As CategoryViewModel) As WarningViewModel
            Return New PlaceholderWarningViewModel(Me, cat)
        End Function
    End Class
End Namespace
