' Records the outcome of migrating one FactSetExportedShape and marks that outcome on the slide. A
' success result pastes a reduced copy of the shape when it is constructed; a failure result keeps
' only the type and the original shape. MarkPresentation then draws a coloured text box, red over
' the original shape for failures and green over the copy for success. Every shape it creates
' carries ResultShapeTag, so DeleteAllResultShapes can later remove all audit marks, and
' ConvertResultListToString summarises a whole run.
Imports LorviLin.Engine.Tools.Extensions
Namespace ImportExcel.FactSetMigration
Friend Class MigrationResult
    Friend Enum MigrationResultType
        Success
        WbNotFound
        SourceNotFound
        Exception
    End Enum

    Private Const ResultShapeTag = "FactSetMigrationResultTag"

    Public ReadOnly Type As MigrationResultType
    Public ReadOnly InitialShape As FactSetExportedShape
    Public ReadOnly ShapeBeforeMigrationCopy As Microsoft.Office.Interop.PowerPoint.Shape

    ''' <summary>
    ''' Failure constructor, so ShapeBeforeMigrationCopy stays Nothing. Success is rejected here
    ''' because MarkPresentation's Success branch reads ShapeBeforeMigrationCopy and would fail on
    ''' Nothing.
    ''' </summary>
    Sub New(result As MigrationResultType, failedConvertionShape As FactSetExportedShape)
        Type = result
        InitialShape = failedConvertionShape
        If result = MigrationResultType.Success Then
            ' Forbidden, a successfull conversion implies to say which shape was created
            Throw New NotSupportedException()
        End If
    End Sub

    ''' <summary>
    ''' The copy is taken now, so it shows the shape as it is when this result is created.
    ''' PptShape's Parent must be a Slide, or the cast in MakeCopyOfInitialShape fails.
    ''' </summary>
    Sub New(shapeToConvert As FactSetExportedShape)
        Type = MigrationResultType.Success
        InitialShape = shapeToConvert
        ShapeBeforeMigrationCopy = MakeCopyOfInitialShape(InitialShape.PptShape)
    End Sub


    ''' <summary>
    ''' Duplicates the shape through the clipboard, so any clipboard content is replaced. Paste
    ''' returns a range, and (1) takes its first shape.
    ''' </summary>
    Private Shared Function MakeCopyOfInitialShape(initialShape As Microsoft.Office.Interop.PowerPoint.Shape) As Microsoft.Office.Interop.PowerPoint.Shape
        initialShape.Copy()
        With CType(initialShape.Parent, Microsoft.Office.Interop.PowerPoint.Slide)
            With .Shapes
                Dim pastedShape As Microsoft.Office.Interop.PowerPoint.Shape = .Paste()(1)
                ' Tagged straight away so the copy is removed along with the other audit shapes.
                TagAsResultShape(pastedShape)

                With pastedShape
                    ' The aspect ratio is locked before Width is set, so height shrinks in
                    ' proportion. For example, 200x100 becomes 100x50, and its top-left corner
                    ' then moves to the original's centre point.
                    .LockAspectRatio = Microsoft.Office.Core.MsoTriState.msoTrue
                    .Width = initialShape.Width / 2
                    .Left = initialShape.HorizontalCenter
                    .Top = initialShape.VerticalMiddle
                End With
                Return pastedShape
            End With
        End With
    End Function


    ''' <summary>
    ''' Walks every slide and removes each shape that carries ResultShapeTag.
    ''' </summary>
    Public Shared Sub DeleteAllResultShapes(pres As Microsoft.Office.Interop.PowerPoint.Presentation)
        For Each slide As Microsoft.Office.Interop.PowerPoint.Slide In pres.Slides
            Dim toDelete As New List(Of Microsoft.Office.Interop.PowerPoint.Shape)
            For Each sh As Microsoft.Office.Interop.PowerPoint.Shape In slide.Shapes
                If PowerpointToolbox.TagKeys.ShapesTags.IsFoundOnShape(sh, ResultShapeTag) Then
                    toDelete.Add(sh)
                End If
            Next

            ' Deletion happens in a second loop, so slide.Shapes is not changed while it is being
            ' enumerated.
            For Each sh As Microsoft.Office.Interop.PowerPoint.Shape In toDelete

                sh.Delete()
            Next
        Next
    End Sub

    ''' <summary>
    ''' The value "1" is arbitrary, because only the tag's presence is checked.
    ''' </summary>
    Private Shared Sub TagAsResultShape(copyShape As Microsoft.Office.Interop.PowerPoint.Shape)
        With copyShape.Tags
            .Add(ResultShapeTag, "1")
        End With
    End Sub

    ''' <summary>
    ''' Builds the report by counting results per type. WbNotFound and SourceNotFound are added
    ''' together, so 3 Success, 1 WbNotFound and 1 SourceNotFound give "3 links successfully
    ''' migrated" and "2 failed because of source not found".
    ''' </summary>
    Public Shared Function ConvertResultListToString(results As List(Of MigrationResult)) As String
        Return "Migration results:" & Environment.NewLine & results.Where(Function(r)
                                                                              Return r.Type = MigrationResultType.Success
                                                                          End Function).Count & " links successfully migrated" & Environment.NewLine & results.Where(Function(r)
                                                                                                                                                                         Return r.Type = MigrationResultType.SourceNotFound OrElse r.Type = MigrationResultType.WbNotFound
                                                                                                                                                                     End Function).Count & " failed because of source not found" & Environment.NewLine & results.Where(Function(r)
                                                                                                                                                                                                                                                                            Return r.Type = MigrationResultType.Exception
                                                                                                                                                                                                                                                                        End Function).Count & " failed because of unspecified error." & Environment.NewLine & Environment.NewLine &
               "To ease auditing, each operation has been logged on the newly created images. When audit is over, simply click the remove shapes button."
    End Function

    ''' <summary>
    ''' The message depends on Type. Failure boxes cover the original shape. The success box covers
    ''' the pasted copy and quotes the workbook path and source address.
    ''' </summary>
    Friend Sub MarkPresentation()
        Select Case Type
            Case MigrationResultType.Exception
                Dim errorBox = CreateResultTextBox(InitialShape.PptShape, RGB(192, 0, 0))
                AddTextToShape(errorBox, "Error when converting this image to an LorviLin link")

            Case MigrationResultType.WbNotFound
                Dim errorBox = CreateResultTextBox(InitialShape.PptShape, RGB(192, 0, 0))
                AddTextToShape(errorBox, "Migration failed, could not find source workbook for this image: " & InitialShape.LastWbPath)

            Case MigrationResultType.SourceNotFound
                Dim errorBox = CreateResultTextBox(InitialShape.PptShape, RGB(192, 0, 0))
                AddTextToShape(errorBox, "Migration failed, source wb could be found(" & InitialShape.LastWbPath & ") but the source itself was not: " & InitialShape.SourceLastAddress)

            Case MigrationResultType.Success
                Dim successBox = CreateResultTextBox(Me.ShapeBeforeMigrationCopy, RGB(0, 164, 80))
                AddTextToShape(successBox, "Migration success!" & Environment.NewLine & "From " & InitialShape.LastWbPath & ", " & InitialShape.SourceLastAddress)

                'Group with ShapeBefore image as well
                With CType(ShapeBeforeMigrationCopy.Parent, Microsoft.Office.Interop.PowerPoint.Slide).Shapes
                    ' The copy and its success box are grouped, and the new group is tagged
                    ' itself. DeleteAllResultShapes looks only at top-level slide shapes, so
                    ' without this tag the group would not be found.
                    TagAsResultShape(.Range({ShapeBeforeMigrationCopy.Name, successBox.Name}).Group())
                End With
        End Select
    End Sub

    ''' <summary>
    ''' Creates a tagged text box on the base shape's slide with the same bounds. The colour sets
    ''' both the 14pt font and the 4pt border.
    ''' </summary>
    Private Shared Function CreateResultTextBox(baseShape As Microsoft.Office.Interop.PowerPoint.Shape, color As Integer) As Microsoft.Office.Interop.PowerPoint.Shape
        With CType(baseShape.Parent, Microsoft.Office.Interop.PowerPoint.Slide).Shapes
            Dim resultBox As Microsoft.Office.Interop.PowerPoint.Shape = .AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, baseShape.Left, baseShape.Top, baseShape.Width, baseShape.Height)
            TagAsResultShape(resultBox)

            With resultBox
                With .TextFrame
                    .HorizontalAnchor = Microsoft.Office.Core.MsoHorizontalAnchor.msoAnchorNone
                    .VerticalAnchor = Microsoft.Office.Core.MsoVerticalAnchor.msoAnchorMiddle
                    .WordWrap = Microsoft.Office.Core.MsoTriState.msoCTrue
                    ' With autosize off, the box keeps the base shape's size whatever the length
                    ' of the message.
                    .AutoSize = Microsoft.Office.Interop.PowerPoint.PpAutoSize.ppAutoSizeNone

                    With .TextRange
                        With .ParagraphFormat
                            .Alignment = Microsoft.Office.Interop.PowerPoint.PpParagraphAlignment.ppAlignLeft
                        End With
                        With .Font
                            .Size = 14
                            .Color.RGB = color
                        End With
                    End With
                End With
                With .Line
                    .Weight = 4
                    .ForeColor.RGB = color
                End With
                ' The size is applied again after the text-frame settings, so the box still
                ' matches the base shape's width and height.
                .Width = baseShape.Width
                .Height = baseShape.Height
            End With
            Return resultBox
        End With
    End Function

    ''' <summary>
    ''' Replaces the whole text of the shape's text frame.
    ''' </summary>
    Private Shared Sub AddTextToShape(sh As Microsoft.Office.Interop.PowerPoint.Shape, text As String)
        With sh.TextFrame
            With .TextRange
                .Text = text
            End With
        End With
    End Sub
End Class
End Namespace
