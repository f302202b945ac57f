' Captures, once at construction, the data the library stores about a PowerPoint shape. That data
' is its name, searchable text, a copy callback, its centre as a fraction of the slide size, any
' Excel link import info and a Power BI link tag value. Text is gathered recursively: groups join
' their members' text, tables join every cell's text row by row, and other shapes give their own
' Text. A group member whose text cannot be read contributes an empty string instead of failing
' the whole group.
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Core
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.PowerBi.Service
Imports LorviLin.Engine.Tools.Extensions

Namespace LibraryV2.Publish.ShapePublisher.PowerPoint
    Public Class PowerPointShapeWrapper
        Implements IShapeWrapper

        Public ReadOnly Property Name As String Implements IShapeWrapper.Name
        Public ReadOnly Property Text As String Implements IShapeWrapper.Text
        Public ReadOnly Property CopyAction As Action Implements IShapeWrapper.CopyAction
        Public ReadOnly Property PositionRelativeToSlide As (Single, Single)? Implements IShapeWrapper.PositionRelativeToSlide
        Public ReadOnly Property ExcelImportInfo As String Implements IShapeWrapper.ExcelImportInfo
        Public ReadOnly Property PowerBiMetadata As String Implements IShapeWrapper.PowerBiMetadata
        Public ReadOnly Property Shape As MsPowerPoint.Shape
        Private ReadOnly _shapeTagService As IShapeTagService = New ShapeTagService()

        Public Sub New(shape As MsPowerPoint.Shape)
            Me.Name = shape.Name
            Me.Shape = shape
            Me.Text = GetAllContainedText(shape)
            ' Copy is bound to this shape now but only runs when a consumer invokes CopyAction.
            Me.CopyAction = AddressOf shape.Copy
            Me.PositionRelativeToSlide = GetPositionRelativeToSlide(shape)
            Me.ExcelImportInfo = GetExcelImportInfo(shape)
            ' Must come after the Shape assignment, because GetPowerBiMetadata reads Me.Shape.
            Me.PowerBiMetadata = GetPowerBiMetadata()
        End Sub

        Public Shared Function GetPositionRelativeToSlide(shape As MsPowerPoint.Shape) As (Single, Single)
            ' Expects the shape's parent to be a Slide; DirectCast throws for any other parent
            ' type.
            Dim slide As Slide = DirectCast(shape.Parent, Slide)
            Dim presentation As Presentation = slide.TryGetParentPresentation
            Dim layout As PageSetup = presentation.PageSetup

            ' Centre divided by slide size: on a 960 by 540 slide, a shape centred at (480, 135)
            ' gives (0.5, 0.25).
            Dim relativeHorizontalPosition = shape.HorizontalCenter / layout.SlideWidth
            Dim relativeVerticalPosition = shape.VerticalMiddle / layout.SlideHeight
            Return (relativeHorizontalPosition, relativeVerticalPosition)
        End Function

        Private Shared Function GetAllContainedText(shape As MsPowerPoint.Shape) As String
            Select Case shape.Type
                Case MsoShapeType.msoGroup
                    Return GetSearchableContentFromGroup(shape)
                Case MsoShapeType.msoTable
                    Return GetSearchableContentFromTable(shape)
                Case Else
                    Return shape.Text
            End Select
        End Function

        Private Shared Function GetSearchableContentFromGroup(shape As MsPowerPoint.Shape) As String
            Dim result As String = ""

            ' Each member goes through GetSearchableContent, so nested groups are walked
            ' recursively and a member that throws yields an empty string.
            For Each shp As MsPowerPoint.Shape In shape.GroupItems
                result = ConcatenateContent(result, GetSearchableContent(shp))
            Next

            Return result
        End Function

        Private Shared Function GetSearchableContent(shape As MsPowerPoint.Shape) As String
            Try
                Return GetAllContainedText(shape)
            Catch
                Return String.Empty
            End Try
        End Function

        Private Shared Function GetSearchableContentFromTable(shape As MsPowerPoint.Shape) As String
            Dim result = String.Empty

            Dim table As Table = shape.Table
            Dim rows As Rows = table.Rows
            For Each row As Row In rows
                ' ...for each cell of table
                Dim cells As CellRange = row.Cells
                For Each cell As Cell In cells
                    Dim shp As MsPowerPoint.Shape = cell.Shape
                    ' Cells are read row by row in collection order, and each non-empty cell text
                    ' is joined to the result with a newline.
                    result = ConcatenateContent(result, shp.Text)
                Next
            Next

            Return result
        End Function

        Private Shared Function ConcatenateContent(leftPart As String, rightPart As String) As String
            ' A newline is inserted only when both sides have non-whitespace content, so empty
            ' cells or members add no blank lines. For "A" and "" the result is "A"; for "" and
            ' "B" it is "B"; for "A" and "B" it is "A", newline, "B".
            Dim isBothPartFilled As Boolean = Not String.IsNullOrWhiteSpace(leftPart) AndAlso Not String.IsNullOrWhiteSpace(rightPart)
            leftPart += CStr(IIf(isBothPartFilled, Environment.NewLine, String.Empty)) + rightPart
            Return leftPart
        End Function

        Private Shared Function GetExcelImportInfo(shape As MsPowerPoint.Shape) As String
            ' Only shapes carrying the link information are read. If there is no link, or reading
            ' or converting it throws, the property stays Nothing.
            If LinkStoredInformation.IsLorviLinLink(shape) Then
                Try
                    Dim linkInfo = New LinkStoredInformation(shape)
                    Return LinkInformationStringConverter.ImportInfoToString(linkInfo)
                Catch ex As Exception
                    Return Nothing
                End Try
            End If

            Return Nothing
        End Function

        Private Function GetPowerBiMetadata() As String
            Return _shapeTagService.GetPowerBiLinkTagValue(Me.Shape)
        End Function
    End Class
End Namespace
