' Copies a text run's text, font name and underline state once when it is constructed. Later edits
' to the run are not reflected.
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.CrossReferencing.ViewModels
Public Class RunViewModel
    Public Property Text As String
    Public Property FontName As String
    Public Property IsUnderlined As Boolean

    Public Sub New(run As Microsoft.Office.Interop.PowerPoint.TextRange)
        Text = run.Text
        FontName = run.Font.Name
        IsUnderlined = run.Font.Underline.ToBoolean()
    End Sub
End Class
End Namespace
