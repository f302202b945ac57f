' Holds one column width, given directly or read from a range's first column. It writes that width
' to ranges and compares widths through AreEqualWithinTolerance rather than exact equality.
Imports LorviLin.Common.Attributes


Namespace ExcelToolbox.Formatting
    <SerializedIn("StyleLibraryPersistence", Method.Compressed Or Method.XML, "")>
    <[Serializable]> _
    Public Class RngColumnWidth
        Inherits RngFormatItem

        Private _myColumnWith As Double

        Public ReadOnly Property MyColumnWidth As Double
            Get
                Return _myColumnWith
            End Get
        End Property

        Public Sub New(ByVal columnWidth As Double)
            _myColumnWith = columnWidth
        End Sub

        Friend Sub New(ByVal rng As Microsoft.Office.Interop.Excel.Range)
            ' Only the first column's width is read, even when the range spans several columns.
            Me.New(DirectCast(rng.Columns(1).ColumnWidth, Double))
        End Sub

        Public Overrides Sub ApplyFormat(ByVal rng As Microsoft.Office.Interop.Excel.Range)
            rng.ColumnWidth = _myColumnWith
            ' After writing, the stored width is replaced with what Excel actually kept, so later
            ' IsEqualTo and IsAlreadyAppliedToRange calls compare against the real width.
            _myColumnWith = rng.ColumnWidth 'if specified width is out of bounds excel adjusts it to the closest allowed value
        End Sub


        Friend Overrides Function IsEqualTo(ByVal width As RngFormatItem) As Boolean
            If width Is Nothing OrElse TypeOf width Is RngColumnWidth = False Then Return False

            Return AreEqualWithinTolerance(_myColumnWith, DirectCast(width, RngColumnWidth)._myColumnWith)
        End Function

        Public Overrides Function IsAlreadyAppliedToRange(ByVal rng As Microsoft.Office.Interop.Excel.Range) As Boolean
            ' A DBNull width means the columns of the range differ, which counts as not applied.
            If TypeOf rng.ColumnWidth Is DBNull Then Return False
            Return AreEqualWithinTolerance(rng.ColumnWidth, _myColumnWith)
        End Function

    End Class
End Namespace
