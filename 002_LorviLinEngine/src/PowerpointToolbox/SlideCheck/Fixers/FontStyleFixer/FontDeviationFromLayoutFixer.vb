Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Fixers.FontStyleFixer
    ''' <summary>
    ''' Gives the text one of the fonts of its layout or master (name, size and color).
    ''' </summary>
    Friend Class FontDeviationFromLayoutFixer
        Inherits FontFixer(Of Common.Style.FontStyle)

        Public Sub New(location As ITextLocation, font As Common.Style.FontStyle)
            MyBase.New(location, font)
        End Sub

        Public Overrides Sub Fix()
            For Each run In Location.SubTextRange.Runs
                run.Font = Font
            Next
        End Sub
    End Class
End Namespace
