Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Fixers.FontStyleFixer
    ''' <summary>
    ''' Gives the text the allowed font name; size and color stay.
    ''' </summary>
    Friend Class NonCompliantFontFixer
        Inherits FontFixer(Of FontName)

        Public Sub New(location As ITextLocation, fontName As String)
            MyBase.New(location, New FontName(fontName))
        End Sub

        Public Overrides Sub Fix()
            For Each run In Location.SubTextRange.Runs
                Dim current = run.Font
                run.Font = New Common.Style.FontStyle(Font.Name, current.Size, current.Color, current.IsBold, current.IsItalic, current.Underline)
            Next
        End Sub
    End Class
End Namespace
