Namespace ImportExcel.Source
    Partial Public MustInherit Class ImportSource

        ''' <summary>Where an exported text goes in Word: the selected text, or the insertion point.</summary>
        Private Shared Function GetTargetTextRange(selection As MsWord.Selection) As MsWord.Range
            Return selection.Range
        End Function
    End Class
End Namespace
