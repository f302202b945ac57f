' Holds an R1C1 address and converts it either to a cell location or to an A1 address. ToLocation
' accepts only addresses that contain both R and C; anything else throws NotImplementedException.
Imports LorviLin.Engine.Excel.Tools
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu.RangeLocations

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.ExcelReferences
Public Structure R1C1Reference
    Public ReadOnly Value As String

    Public Sub New(value As String)
        Me.Value = value
    End Sub

    Public Function ToLocation() As IRangeLocation
        If Value.Contains("C") AndAlso Value.Contains("R") Then
            Return New CellLocation(Me)
        Else
            Throw New NotImplementedException("Can only parse R1C1 containing both column and row")
        End If
    End Function

    Public Function ToA1() As A1Reference
        Dim r1C1Name As String = Me.Value
        Dim a1Name As A1Reference
        ' Splitting "R3C2" on R and C gives "", "3" and "2". Three parts produce the letter for
        ' column 2 followed by row 3.
        Dim formulaItems = r1C1Name.Split("R"c, "C"c)

        If formulaItems.Length = 3 Then
            Dim columnIndex = Integer.Parse(formulaItems(2))
            Dim letter = ExcelAddressHelper.IndexToColumn(columnIndex)

            a1Name = New A1Reference(letter & formulaItems(1))
        ElseIf formulaItems.Length = 2 AndAlso r1C1Name.Contains("C") Then
            Dim columnIndex = Integer.Parse(formulaItems(1))
            Dim letter = ExcelAddressHelper.IndexToColumn(columnIndex)

            a1Name = New A1Reference(letter)
        ElseIf formulaItems.Length = 2 AndAlso r1C1Name.Contains("R") Then
            a1Name = New A1Reference(formulaItems(1))
        Else
            Throw New ApplicationException("Can't parse R1C1Name")
        End If

        Return a1Name
    End Function
End Structure
End Namespace
