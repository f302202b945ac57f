' Builds the sizing guide from plain Excel shapes and recognises it later by name. The guide is an
' outlined frame whose size is scaled by the account's export resize ratio, an icon in the frame's
' lower left corner and a filled label just below the frame. All three are grouped as one shape.
' Each part and the group are set to move with cells without being resized by them.
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.Tools.Extensions
Imports Excel = Microsoft.Office.Interop.Excel
Imports Core = Microsoft.Office.Core

Namespace ImportExcel.SizingGuide
    Public Class SizingGuideShapes

        Private Const SizingGuideName As String = "Sizing Guide"
        Private Const LineWeight As Single = 1.5
        Private Const FontName As String = "Segoe UI"
        Private Const FontSize As Integer = 8
        Private Shared ReadOnly TextColor As Integer = RGB(255, 255, 255)
        Private Shared ReadOnly SizingGuideColor As Integer = RGB(198, 75, 44)
        Private Shared ReadOnly Property IconFileName As String = PathHelper.Combine(Common.Config.FileSystem.ResourceFolder, "SizingGuideIcon.png")

        ''' <summary>
        ''' Reading the name of a shape can throw; such a shape is treated as not being a guide.
        ''' </summary>
        Public Shared Function IsAnIndicatorShape(shape As MsExcel.Shape) As Boolean
            Try
                Return shape.Name = SizingGuideName
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Draws the guide at the given place and size: the frame (resized by the export ratio), the
        ''' icon in its corner and the explanation below it, grouped as one shape named as a guide.
        ''' </summary>
        Public Shared Function Draw(shapes As MsExcel.Shapes, pictures As MsExcel.Pictures, left As Single, top As Single, width As Single, height As Single) As MsExcel.Shape
            Dim mainShape = CreateMainShape(shapes, left, top, width, height)
            Dim infoShape = CreateInfoShape(pictures, mainShape)
            Dim explanationShape = CreateExplanationShape(shapes, mainShape)
            ' The three parts are grouped by name. The group then gets the guide name that
            ' IsAnIndicatorShape and Hide look for.
            Dim guide As MsExcel.Shape = shapes.Range(New String() {mainShape.Name, infoShape.Name, explanationShape.Name}).Group()
            guide.Name = SizingGuideName
            guide.Placement = MsExcel.XlPlacement.xlMove
            Return guide
        End Function

        ''' <summary>
        ''' The icon is inserted at its file size, halved in height and placed inside the frame's
        ''' lower left corner. Example: a frame with top 100 and height 200 and a halved icon height
        ''' of 40 gives an icon top of 260. The frame height used here already includes the export
        ''' ratio.
        ''' </summary>
        Private Shared Function CreateInfoShape(pictures As MsExcel.Pictures, mainShape As MsExcel.Shape) As MsExcel.Picture
            Dim infoPicture As MsExcel.Picture = pictures.Insert(IconFileName)
            With infoPicture
                .Height /= 2
                .Top = mainShape.Top + mainShape.Height - infoPicture.Height
                .Left = mainShape.Left
            End With
            Return infoPicture
        End Function

        Private Shared Function CreateExplanationShape(shapes As MsExcel.Shapes, mainShape As MsExcel.Shape) As MsExcel.Shape
            ' Created 1 by 1 at the frame's corner; SetText grows it to fit the text before it is
            ' moved.
            Dim explanationShape As MsExcel.Shape = shapes.AddShape(Core.MsoAutoShapeType.msoShapeRectangle, mainShape.Left, mainShape.Top, 1, 1)
            explanationShape.Placement = MsExcel.XlPlacement.xlMove
            explanationShape.Fill.Visible = True.ToMsoTriState()
            explanationShape.Fill.ForeColor.RGB = SizingGuideColor

            ApplyFontStyle(explanationShape)

            SetText(explanationShape, Common.Language.Messages.Instance.ExcelWordPptLink.SizingGuide.SizingGuideExplanation)

            ApplyBorder(explanationShape)

            ' Placed directly under the frame: a frame with top 100 and height 200 puts the label
            ' top at 300.
            explanationShape.Top = mainShape.Top + mainShape.Height
            Return explanationShape
        End Function

        Private Shared Sub ApplyFontStyle(shape As MsExcel.Shape)
            With shape.TextFrame2.TextRange.Font
                .Fill.ForeColor.RGB = TextColor
                .Name = FontName
                .Size = FontSize
            End With
        End Sub

        ''' <summary>
        ''' Auto size with wrapping off first grows the shape to hold the text on a single line.
        ''' Switching afterwards to fitting the text to the shape stops the shape from resizing with
        ''' its text.
        ''' </summary>
        Private Shared Sub SetText(shape As MsExcel.Shape, text As String)
            With shape.TextFrame2
                .AutoSize = Core.MsoAutoSize.msoAutoSizeShapeToFitText
                .WordWrap = False.ToMsoTriState()
                .TextRange.Text = text
                .AutoSize = Core.MsoAutoSize.msoAutoSizeTextToFitShape
            End With
        End Sub

        Private Shared Function CreateMainShape(shapes As MsExcel.Shapes, left As Single, top As Single, width As Single, height As Single) As MsExcel.Shape
            Dim mainShape As MsExcel.Shape = shapes.AddShape(Core.MsoAutoShapeType.msoShapeRectangle, left, top, width, height)
            mainShape.Placement = MsExcel.XlPlacement.xlMove

            ' The frame is drawn as an outline only, so the cells under it stay visible.
            mainShape.Fill.Visible = False.ToMsoTriState()

            ApplyBorder(mainShape)

            LockAspectRatioAndApplyExportRatio(mainShape)
            Return mainShape
        End Function

        ''' <summary>
        ''' Draws a solid 1.5 point line in the guide colour, fully opaque; both the frame and the
        ''' label use it.
        ''' </summary>
        Private Shared Sub ApplyBorder(shape As MsExcel.Shape)
            shape.Line.Visible = True.ToMsoTriState()
            shape.Line.Weight = LineWeight
            shape.Line.DashStyle = Core.MsoLineDashStyle.msoLineSolid
            shape.Line.ForeColor.RGB = SizingGuideColor
            shape.Line.Transparency = 0
        End Sub

        ''' <summary>
        ''' With the aspect ratio locked, dividing the width also scales the height. Example: 300 by
        ''' 150 with a ratio of 1.5 becomes 200 by 100. A ratio of zero or less leaves the size
        ''' unchanged, which also avoids dividing by zero.
        ''' </summary>
        Private Shared Sub LockAspectRatioAndApplyExportRatio(shape As MsExcel.Shape)
            shape.LockAspectRatio = True.ToMsoTriState()
            If Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.ExportResizeRatio > 0 Then
                shape.Width /= Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.ExportResizeRatio
            End If
        End Sub
    End Class
End Namespace
