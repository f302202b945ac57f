' Normalizes the shapes on every slide of the destination presentation. It hides the borders of
' some header cells, resets text margins and sets line weights. Each shape, inner shapes included,
' takes only the first branch in ConvertShape whose test matches. A failure on one shape is logged
' and the loop goes on with the next. Sizes and margins are in PowerPoint points.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.ZalderenSpecifics
Friend Class ZalderenShapeConverter
    Private Const Transparent As Single = 1.0F
    Private Const ZalderenLineWeight As Single = 0.75F
    Private Const NoMargin As Single = 0.0F
    Private Const ShapeAllAroundMargin As Single = 5.67F
    Private Const MaximalMarginToOverwrite As Single = 28.3F
    Private ReadOnly _destinationPresentation As Presentation
    Public Sub New(destinationPresentation As Presentation)
        _destinationPresentation = destinationPresentation
    End Sub

    Public Sub ConvertShapes()
        ' SelectMany flattens grouped shapes so their inner shapes are converted too.
        _destinationPresentation.SlidesShapeList() _
            .SelectMany(Function(s) s.InnerShapes) _
            .ForEach(Sub(s) TryConvertShape(s))
    End Sub

    Private Shared Sub TryConvertShape(shape As Shape)
        Try
            ConvertShape(shape)
        Catch ex As Exception
            Log.Error($"Error while converting shape {shape.Name}", ex)
        End Try
    End Sub

    Private Shared Sub ConvertShape(shape As Shape)
        If shape.IsTable() Then
            ConvertTableBorders(shape.Table)
        ElseIf shape.IsPlaceholder() Then
            ' Placeholders get all four margins set to 0 whatever their current value. With a
            ' target margin of 0, the size checks never block the change for non-negative sizes.
            ConvertShapeMargin(shape, 0, Function(dummyMargin) True)
        ElseIf shape.Type = Microsoft.Office.Core.MsoShapeType.msoTextBox Then
            ' Text boxes keep a margin of 0 or one of 28.3 or more; only margins in between are
            ' reset to 5.67.
            ConvertShapeMargin(shape, ShapeAllAroundMargin, AddressOf CanOverwriteTextBoxMargin)
        ElseIf Not String.IsNullOrEmpty(shape.Text) Then
            ' Other shapes with text get any margin below 28.3 reset to 5.67, including 0.
            ConvertShapeMargin(shape, ShapeAllAroundMargin, AddressOf CanOverwriteShapeMargin)
        ElseIf IsLine(shape) Then
            ConvertLine(shape.Line)
        End If
    End Sub

    Private Shared Sub ConvertTableBorders(table As Table)
        Dim tableRows As Rows = table.Rows
        ' Rows is a one-based COM collection, so an empty table must return before reading row 1.
        If tableRows.Count < 1 Then Return

        Dim firstRow = tableRows(1)
        For Each cell As Cell In firstRow.Cells()
            With cell.Shape.Fill.ForeColor
                ' Only first-row cells whose fill uses the Text1 theme color lose their borders.
                If Not .ObjectThemeColor = Microsoft.Office.Core.MsoThemeColorIndex.msoThemeColorText1 Then Continue For
                HideCellBorders(cell)
            End With
        Next
    End Sub

    Private Shared Sub HideCellBorders(cell As Cell)
        ' Every PpBorderType value is used, diagonals included. Transparency 1 makes each border
        ' fully transparent.
        Dim allBordersType = [Enum].GetValues(GetType(PpBorderType)).Cast(Of PpBorderType)()
        allBordersType.ForEach(Sub(borderType) cell.Borders(borderType).Transparency = Transparent)
    End Sub

    Private Shared Sub ConvertShapeMargin(shape As Shape, allAroundMargin As Single, canoverwriteMargin As Func(Of Single, Boolean))
        ' Hidden shapes keep their margins.
        If Not shape.Visible.ToBoolean() Then Return
        Dim frame As TextFrame = shape.TextFrame

        ' A margin is skipped when it would exceed a tenth of the size. For example, height 50
        ' gives 5 < 5.67, so top and bottom stay; height 60 gives 6, so they are reset.
        Dim tooSmallHeight As Boolean = (shape.Height * 0.1F) < allAroundMargin
        If Not tooSmallHeight Then
            If canoverwriteMargin(frame.MarginTop) Then frame.MarginTop = allAroundMargin
            If canoverwriteMargin(frame.MarginBottom) Then frame.MarginBottom = allAroundMargin
        End If

        Dim tooSmallWidth As Boolean = (shape.Width * 0.1F) < allAroundMargin
        ' Width is checked after top and bottom, so a narrow shape can still get new vertical
        ' margins.
        If tooSmallWidth Then Return
        If canoverwriteMargin(frame.MarginRight) Then frame.MarginRight = allAroundMargin
        If canoverwriteMargin(frame.MarginLeft) Then frame.MarginLeft = allAroundMargin
    End Sub

    Private Shared Function CanOverwriteTextBoxMargin(margin As Single) As Boolean
        Return margin > 0 AndAlso CanOverwriteShapeMargin(margin)
    End Function

    Private Shared Function CanOverwriteShapeMargin(margin As Single) As Boolean
        Return margin < MaximalMarginToOverwrite
    End Function

    Private Shared Function IsLine(shape As Shape) As Boolean
        ' AndAlso binds tighter than OrElse, so this is a line shape, or an auto shape that is a
        ' connector.
        Return shape.Type = Microsoft.Office.Core.MsoShapeType.msoLine OrElse
            shape.Type = Microsoft.Office.Core.MsoShapeType.msoAutoShape AndAlso
            shape.Connector.ToBoolean()
    End Function

    Private Shared Sub ConvertLine(lineFormat As LineFormat)
        ' Invisible outlines keep their weight.
        If Not lineFormat.Visible.ToBoolean() Then Return

        lineFormat.Weight = ZalderenLineWeight
    End Sub
End Class
End Namespace
