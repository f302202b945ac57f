Namespace ImportExcel.Source
    ''' <summary>Cell text made ready for the places it is exported to.</summary>
    Friend Module TextFormatter

        ''' <summary>
        ''' A line break of the cell becomes a manual line break in Word, so the whole text stays in
        ''' the one field instead of splitting it into paragraphs.
        ''' </summary>
        Public Function PrepareTextForWord(text As String) As String
            If String.IsNullOrEmpty(text) Then Return text
            Return text.Replace(vbCrLf, vbVerticalTab).Replace(vbLf, vbVerticalTab).Replace(vbCr, vbVerticalTab)
        End Function
    End Module
End Namespace
