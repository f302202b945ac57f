Imports System.Windows
Imports System.Windows.Media.Imaging
Imports LorviLin.Common.Helpers

Namespace WordToolbox.SmartCheck.UI
    ''' <summary>
    ''' View model for an unsolvable warning
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, Feature:="default")>
    Public Class UnsolvableWarningViewModel
        Inherits WarningViewModel

        ''' <summary>
        ''' Icon corresponding to an unsolvable warning
        ''' </summary>
        Private Shared ReadOnly UnsolvableIcon As BitmapImage = ImagesHelper.LoadBitmapImage("pack://application:,,,/Jalbera.LorviLin.Engine;component/Resources/SmartCheck_unsolvable.png")

        ''' <inheritdoc />
        Public Overrides ReadOnly Property MainText As String
            Get
                ' The name is the main line and the text in context the secondary one.
                ' PlaceholderWarningViewModel swaps these.
                Return Warning.Name
            End Get
        End Property

        ''' <inheritdoc />
        Public Overrides ReadOnly Property SecondaryText As String
            Get
                Return Warning.CurrentTextWithContext
            End Get
        End Property
        
        ''' <inheritdoc />
        Public Overrides ReadOnly Property Icon As BitmapImage
            Get
                ' The icon is loaded once when the type is first used and shared by every
                ' instance.
                Return UnsolvableIcon
            End Get
        End Property
        
        ''' <inheritdoc />
        Public Overrides ReadOnly Property IsFixButtonEnabled As Boolean
            Get
                ' The button is both disabled and collapsed, so it can be neither seen nor
                ' clicked.
                Return False
            End Get
        End Property

        ''' <inheritdoc />
        Public Overrides ReadOnly Property IsFixButtonVisible As Visibility
            Get
                Return Visibility.Collapsed
            End Get
        End Property

        ''' <summary>
        ''' View model for an unsolvable warning
        ''' </summary>
        ''' <param name="w">Warning the view model points to</param>
        ''' <param name="parentCategory">Category view model containing the current view model</param>
        Public Sub New(w As Warnings.IWarning, parentCategory As CategoryViewModel)
            ' Fix below does nothing and does not call the base implementation, so the warning's
            ' own Fix, which throws NotSupportedException, is not reached from here.
            MyBase.New(w, parentCategory)
        End Sub

        ''' <inheritdoc />
        Public Overrides Sub Fix(fixParameters As Object)
            ' Do nothing: Impossible to fix from here
        End Sub
    End Class
End Namespace
