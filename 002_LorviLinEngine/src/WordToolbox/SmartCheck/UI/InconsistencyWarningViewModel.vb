Imports LorviLin.Common.Language

Namespace WordToolbox.SmartCheck.UI
    ''' <summary>
    ''' View model for an inconsistency warning
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, Feature:="default")>
    Public Class InconsistencyWarningViewModel
        Inherits WarningViewModel

        ''' <summary>
        ''' View model for an inconsistency warning
        ''' </summary>
        ''' <param name="w">Warning the view model points to</param>
        ''' <param name="parentCategory">Category view model containing the current view model</param>
        Public Sub New(w As Warnings.IWarning, parentCategory As CategoryViewModel)
            MyBase.New(w, parentCategory)
        End Sub

        ''' <inheritdoc />
        Public Overrides ReadOnly Property FixButtonName As String
            Get
                ' The button caption differs because several fix choices are offered, one per
                ' parameter.
                Return Messages.Instance.SmartCheck.UI.UseThis
            End Get
        End Property

        ''' <inheritdoc />
        Public Overrides ReadOnly Property SecondaryText As String
            Get
                ' No secondary line is shown.
                Return ""
            End Get
        End Property

        ''' <inheritdoc />
        Public Overrides Sub Fix(fixParameters As Object)
            ' A Nothing parameter is ignored, so a fix only runs when a choice is supplied.
            If fixParameters IsNot Nothing Then MyBase.Fix(fixParameters)
        End Sub

        ''' <inheritdoc />
        Protected Overrides Sub FixButtonClick(fixParameters As Object)
            ' The fix is routed through the parent category with the chosen parameter. Parent must
            ' be a CategoryViewModel, or DirectCast throws InvalidCastException.
            If fixParameters IsNot Nothing Then DirectCast(Parent, CategoryViewModel).Fix(fixParameters)
        End Sub
    End Class
End Namespace
