Imports System.Windows.Media.Imaging

Namespace WordToolbox.SmartCheck.UI
    ''' <summary>
    ''' View model for a placeholder warning
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, Feature:="default")>
    Public Class PlaceholderWarningViewModel
        Inherits UnsolvableWarningViewModel

        ''' <inheritdoc />
        Public Overrides ReadOnly Property MainText As String
            Get
                ' The placeholder text itself is the main line. Its name would only repeat the
                ' category, which PlaceholderWarning also takes from the checker name.
                Return Warning.CurrentTextWithContext
            End Get
        End Property

        ''' <inheritdoc />
        Public Overrides ReadOnly Property SecondaryText As String
            Get
                ' Left empty because the text is already the main line.
                Return ""
            End Get
        End Property

        ''' <inheritdoc />
        Public Overrides ReadOnly Property Icon As BitmapImage
            Get
                ' Uses the generic warning icon rather than the unsolvable icon of the base class.
                Return WarningViewModel.WarningIcon
            End Get
        End Property

        ''' <summary>
        ''' View model for a placeholder warning
        ''' </summary>
        ''' <param name="w">Warning the view model points to</param>
        ''' <param name="parentCategory">Category view model containing the current view model</param>
        Public Sub New(w As Warnings.IWarning, parentCategory As CategoryViewModel)
            MyBase.New(w, parentCategory)
        End Sub
    End Class
End Namespace
