Namespace ExcelToolbox.Formatting
    ''' <summary>
    ''' One stored piece of range formatting (fill, font, alignment, border, number format, width,
    ''' height or a whole line style): applied to a range, compared with another item, and checked
    ''' against what a range already shows.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class RngFormatItem

        ''' <summary>Row heights and column widths that Excel rounds still count as equal.</summary>
        Private Const SizeTolerance As Double = 0.1

        Public MustOverride Sub ApplyFormat(rng As Microsoft.Office.Interop.Excel.Range)

        Public MustOverride Function IsAlreadyAppliedToRange(rng As Microsoft.Office.Interop.Excel.Range) As Boolean

        Friend MustOverride Function IsEqualTo(item As RngFormatItem) As Boolean

        Friend Shared Function AreEqualWithinTolerance(first As Double, second As Double) As Boolean
            Return LorviLin.Common.Helpers.DoubleHelper.AreEqualWithinTolerance(first, second, SizeTolerance)
        End Function

    End Class
End Namespace
