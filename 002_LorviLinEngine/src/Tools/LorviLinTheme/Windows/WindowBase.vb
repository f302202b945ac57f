Imports System.Windows
Imports LorviLin.Engine.Tools.Extensions

Namespace Tools.LorviLinTheme.Windows
Public Class WindowBase
    Inherits Window

    ''' <summary>
    ''' The theme's styles stand in every window's resources before its XAML loads, so that its
    ''' StaticResource keys, its own Style included, resolve; the theme loads once a thread.
    ''' </summary>
    Public Sub New()
        Resources.MergedDictionaries.Add(New LorviLin.Common.Wpf.SharedResourceDictionary With {
            .Source = New Uri("/Jalbera.LorviLin.Engine;component/Resources/LiveResources/Styles/Tools.xaml", UriKind.Relative)
        })
    End Sub

    ''' <summary>
    ''' Shows modally with the engine instance as owner.
    ''' </summary>
    Public Function SaferShowDialogWithOwner(Optional exceptionTextIfRunningFromTests As String = Nothing) As Boolean?
      Return WindowExtensions.SaferShowDialogWithOwner(Me, Engine.Instance, exceptionTextIfRunningFromTests)
    End Function

    ''' <summary>
    ''' Overloads hides by signature only; through a Window-typed reference the base ShowDialog
    ''' still runs.
    ''' </summary>
    <Obsolete("Use ShowDialogWithOwner for a modal window")>
    Public Overloads Function ShowDialog() As Boolean?
        Return Nothing
    End Function

End Class
End Namespace
