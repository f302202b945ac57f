' Makes the text-frame margins of the shapes in a slide range match the target presentation's
' defaults. ExecuteAsync adds a zero-size text box to the target's first slide and uses it as the
' margin source for text boxes. It uses the presentation's DefaultShape as the source for all
' other shapes. Every slide's shapes are expanded through InnerShapes, and the shapes that
' ShapeDAL.IsTocShape flags and placeholders are dropped. Each remaining shape then gets its four
' margins copied. A Finally block deletes the temporary text box even when the margin pass throws,
' and the returned task is already completed with the same slide range.
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.SlideConverter.MigrationOperations

Class MarginConversion
    Implements IMigrationOperation

    ''' <summary>
    ''' Supplies the reference margins and hosts the temporary text box on its first slide.
    ''' </summary>
    Private ReadOnly _targetPresentation As Microsoft.Office.Interop.PowerPoint.Presentation
    Public ReadOnly Property OperationName As String Implements IMigrationOperation.OperationName

    Friend Sub New(targetPresentation As Microsoft.Office.Interop.PowerPoint.Presentation)
        OperationName = Language.Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.AdjustingSlidesNewLayouts
        _targetPresentation = targetPresentation
    End Sub

    Public Function ExecuteAsync(slideRange As Microsoft.Office.Interop.PowerPoint.SlideRange) As Task(Of Microsoft.Office.Interop.PowerPoint.SlideRange) Implements IMigrationOperation.ExecuteAsync
        Dim defaultShape As Microsoft.Office.Interop.PowerPoint.Shape = _targetPresentation.DefaultShape
        ' Slides(1) is 1-based, so the target must hold at least one slide before any margin can
        ' be read.
        Dim defaultTextBox As Microsoft.Office.Interop.PowerPoint.Shape = InsertInvisibleDefaultTextBoxInTargetPresentation()

        Try
            Dim allShapes As IEnumerable(Of Microsoft.Office.Interop.PowerPoint.Shape) = GetAllShapes(slideRange)
            ' Where is lazy, so the enumeration and this filter run only when ApplyDefaultMargins
            ' iterates, while the temporary text box still exists.
            Dim shapesInSlides = allShapes.Where(Function(s) Not PowerpointToolbox.TOCV3.ShapeDAL.IsTocShape(s) AndAlso
                                                             s.Type <> Microsoft.Office.Core.MsoShapeType.msoPlaceholder)

            ApplyDefaultMargins(shapesInSlides, defaultTextBox, defaultShape)
        Finally
            TryDeleteDefaultTextBox(defaultTextBox)
        End Try

        Return Task.FromResult(slideRange)
    End Function

    Private Function InsertInvisibleDefaultTextBoxInTargetPresentation() As Microsoft.Office.Interop.PowerPoint.Shape
        ' A new text box takes the presentation's default text-box formatting. Zero width and
        ' height at position 0,0 keep it out of sight until it is deleted.
        Return _targetPresentation.Slides(1).Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, 0, 0, 0, 0)
    End Function

    Private Shared Function GetAllShapes(slides As Microsoft.Office.Interop.PowerPoint.SlideRange) As IEnumerable(Of Microsoft.Office.Interop.PowerPoint.Shape)

        Dim shapesInSlides As IEnumerable(Of Microsoft.Office.Interop.PowerPoint.Shape) = (
            From slide In slides.ToList()
            From shape In slide.Shapes.ToList()
            Select shape
        )

        ' The result holds only what InnerShapes yields for each top-level shape, so a shape whose
        ' InnerShapes is empty contributes nothing.
        Dim allShapes As IEnumerable(Of Microsoft.Office.Interop.PowerPoint.Shape) = (
            From shape In shapesInSlides
            From innerShape In shape.InnerShapes()
            Select innerShape
        )

        Return allShapes
    End Function

    Private Shared Sub ApplyDefaultMargins(shapes As IEnumerable(Of Microsoft.Office.Interop.PowerPoint.Shape),
                                           defaultTextBox As Microsoft.Office.Interop.PowerPoint.Shape,
                                           defaultShape As Microsoft.Office.Interop.PowerPoint.Shape)
        For Each shape As Microsoft.Office.Interop.PowerPoint.Shape In shapes
            ' The try is per shape: a failure is logged and the loop moves on to the next shape.
            Try
                Dim referenceShape As Microsoft.Office.Interop.PowerPoint.Shape = GetReference(shape.Type, defaultTextBox, defaultShape)
                ApplyShapeMargins(shape, referenceShape)
            Catch ex As Exception
                Log.Error("Could not apply default margins", ex)
            End Try
        Next
    End Sub

    Friend Shared Function GetReference(shapeType As Microsoft.Office.Core.MsoShapeType,
                                        textBox As Microsoft.Office.Interop.PowerPoint.Shape,
                                        regularShape As Microsoft.Office.Interop.PowerPoint.Shape) As Microsoft.Office.Interop.PowerPoint.Shape

        ' Only msoTextBox shapes take the text-box reference. Every other type, including
        ' autoshapes and pictures, takes DefaultShape.
        Return If(shapeType = Microsoft.Office.Core.MsoShapeType.msoTextBox, textBox, regularShape)

    End Function

    Friend Shared Sub ApplyShapeMargins(shape As Microsoft.Office.Interop.PowerPoint.Shape,
                                        referenceShape As Microsoft.Office.Interop.PowerPoint.Shape)
        ' Shapes without a text frame, or with no reference shape, are left unchanged.
        If (Not shape.TryHasTextFrame() OrElse referenceShape Is Nothing) Then
            Return
        End If
        Dim referenceTextFrame As Microsoft.Office.Interop.PowerPoint.TextFrame = referenceShape.TextFrame
        Dim targetTextFrame As Microsoft.Office.Interop.PowerPoint.TextFrame = shape.TextFrame

        targetTextFrame.MarginBottom = referenceTextFrame.MarginBottom
        targetTextFrame.MarginLeft = referenceTextFrame.MarginLeft
        targetTextFrame.MarginRight = referenceTextFrame.MarginRight
        targetTextFrame.MarginTop = referenceTextFrame.MarginTop

    End Sub

    Private Shared Sub TryDeleteDefaultTextBox(defaultTextBox As Microsoft.Office.Interop.PowerPoint.Shape)
        Try
            defaultTextBox.Delete()
        Catch ex As System.Runtime.InteropServices.COMException
            ' Only COM failures are swallowed. Any other exception escapes from the Finally block
            ' in ExecuteAsync.
            Log.Error("Could not delete textbox used for Margin Conversion", Nothing)
        End Try
    End Sub

End Class

End Namespace
