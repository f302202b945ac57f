' Freezes text-bearing shapes by pasting an enhanced-metafile picture of each one over it, hiding
' the original, and tagging both so that UnFreeze can later delete the pictures and reveal the
' originals. Freeze picks its path from the selection: selected shapes are frozen one by one, and
' otherwise every active slide is frozen as a whole. A whole slide has its eligible shapes grouped
' with two corner marker shapes and captured as one picture. Rendering metrics come from throwaway
' shapes that are copied to the clipboard as bitmaps. The screen pixels per point and the border
' offset of each capture are both measured this way and are used to place the pasted picture in
' points.
Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms
Imports log4net
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Language
Imports LorviLin.Common.Exceptions
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions.PptShapeExtensions
Imports LorviLin.Engine.Tools.Extensions.PptShapeRangeExtensions
Imports LorviLin.Engine.Tools.Extensions.PptSlideExtensions
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace PowerpointToolbox.ShapeManipulation
    Friend Class Freezer
        ''' <summary>
        ''' Base for the names that make grouped shapes unique while a slide is frozen;
        ''' RestoreShapeNames puts the original names back afterwards.
        ''' </summary>
        Private Const LorviLinTemporaryName As String = "LorviLinTemporaryName"
        Private Const LorviLinPixelRight As String = "LorviLinPixelRight"
        Private Const LorviLinPixelBottom As String = "LorviLinPixelBottom"

        ''' <summary>
        ''' Fill colour of the probe rectangle in ComputeOffsetinPixel; FirstRefColorPixel compares
        ''' each bitmap pixel against it with the alpha byte masked off.
        ''' </summary>
        Private Const RefColor As Integer = &HFF00FF

        ''' <summary>
        ''' Pixel position of the first reference-colour pixel in a captured bitmap, with Top as the
        ''' row and Left as the column.
        ''' </summary>
        Private Class Offset
            Friend ReadOnly Top As Single
            Friend ReadOnly Left As Single

            Friend Sub New(ByVal top As Integer, ByVal left As Integer)
                Me.Top = top
                Me.Left = left
            End Sub

        End Class

        ''' <summary>
        ''' With a shape or text selection, only the selected shapes are frozen, each on its own;
        ''' any other selection type freezes every active slide. An exception skips the final
        ''' clipboard clear.
        ''' </summary>
        Friend Shared Sub Freeze(ByVal appP As MsPowerPoint.Application)
            Log.Info("Freeze: start")
            Dim sel = appP.ActiveWindow.Selection
            Select Case sel.Type
                Case PpSelectionType.ppSelectionShapes, PpSelectionType.ppSelectionText
                    Dim shapeR = sel.ShapeRange
                    Dim sli = CType(shapeR.Parent, Slide)
                    ' Measured once here and reused for every selected shape; it briefly adds and
                    ' deletes a rectangle on the slide.
                    Dim pixelPerPointRatio As Single = ComputePptPixelPerPointRatio(sli)
                    If OfficeVersionHelper.GetMajorVersionNumber >= 15 AndAlso
                        shapeR.Count = 1 AndAlso
                       ToolsPpt.IsUnpublishablePlaceholder(shapeR(1)) Then
                        Throw New ErrorMessageException(Messages.PowerPoint.ShapeManipulation.Freezer.CannotFreezeASinglePlaceholderWithoutText)
                    End If

                    ' Pictures, hidden shapes, TOC shapes, footers, textless non-groups and the
                    ' slide title are dropped; if nothing is left, the user gets an error instead
                    ' of a silent no-op.
                    Dim freezableCandidates = FilterShapeRange(shapeR)
                    If Not freezableCandidates.Any Then Throw New ErrorMessageException(Messages.PowerPoint.ShapeManipulation.Freezer.InvalidShapeSelection)

                    FreezeIndividualShapes(freezableCandidates, pixelPerPointRatio)
                Case Else
                    For Each sli As Slide In ToolsPpt.GetActiveSlidesOrNothing(appP)
                        FreezeSlide(sli)
                    Next
            End Select
            ' The copy-paste steps leave shapes or images on the clipboard, so the clipboard is
            ' emptied once all freezing is done.
            ClipboardAPI.ClipboardWrapper.ClearClipboard()
            Log.Info("Freeze: success")
        End Sub

        Private Shared Sub FreezeIndividualShapes(shapes As List(Of Shape), pixelPerPoint As Single)

            For Each currentShape As Shape In shapes
                FreezeOneShape(currentShape, pixelPerPoint)
            Next
        End Sub

        ''' <summary>
        ''' The picture is tagged "1" and the original "0" before the original is hidden; UnFreeze
        ''' relies only on these tags plus visibility to undo the freeze.
        ''' </summary>
        Private Shared Sub FreezeOneShape(shape As Shape, pixelPerPoint As Single)
            Dim shapeRange = CopyPasteRepositionAndRotate(shape, pixelPerPoint)
            SetAsFrozenCopy(shapeRange(1))
            SetAsOriginalShape(shape)
            shape.Visible = False.ToMsoTriState
        End Sub

        ''' <summary>
        ''' Rotation is zeroed during the capture so that the image and the offset probe are both
        ''' axis-aligned. The Finally block restores the original angle on the shape and applies it
        ''' to the picture, even if the paste fails. For example, a shape at 30° is captured at 0°,
        ''' and then both the shape and its picture are set to 30°.
        ''' </summary>
        Private Shared Function CopyPasteRepositionAndRotate(shape As Shape, pixelPerPoint As Single) As ShapeRange
            Dim outputShapes As ShapeRange = Nothing
            Dim shapeRotation As Single = shape.Rotation
            Try
                shape.Rotation = 0
                outputShapes = CopyPasteAndReposition(shape, pixelPerPoint)
            Finally
                shape.Rotation = shapeRotation
                If outputShapes IsNot Nothing Then
                    outputShapes.Rotation = shapeRotation
                End If
            End Try
            Return outputShapes
        End Function

        ''' <summary>
        ''' The picture is moved up and left by the measured border offset, converted from pixels to
        ''' points. For example, an offset of 3 px at 1.5 px per point moves it 2 points above the
        ''' shape's Top.
        ''' </summary>
        Private Shared Function CopyPasteAndReposition(shape As Shape, pixelPerPoint As Single) As ShapeRange
            Dim sh = shape.Parent.shapes
            Dim shapeCopies = CopyPaste(sh, shape)

            ' Compute offset between shape and its pasted image !! There can be an offset related to the border of the shape
            Dim offset = ComputeOffsetinPixel(shape)
            Dim newSh As Shape = shapeCopies(1)
            newSh.Top = shape.Top - offset.Top / pixelPerPoint
            newSh.Left = shape.Left - offset.Left / pixelPerPoint
            ' Only versions below 16 have the picture forced back to the shape's size; the aspect
            ' ratio is locked after that resize.
            If OfficeVersionHelper.GetMajorVersionNumber < 16 Then
                newSh.Width = shape.Width
                newSh.Height = shape.Height
            End If
            newSh.LockAspectRatio = True.ToMsoTriState

            ' The target position is one above the original's current z-order position, which
            ' keeps the picture next to the shape in the stacking order.
            newSh.SendBackwardUntil(shape.ZOrderPosition + 1)
            newSh = Nothing
            Return shapeCopies
        End Function

        ''' <summary>
        ''' PasteSpecial as an enhanced metafile turns the copied shape into a picture; callers use
        ''' item 1 of the returned range.
        ''' </summary>
        Private Shared Function CopyPaste(shapes As Shapes, shape As Shape) As ShapeRange
            Return ClipboardAPI.ClipboardWrapper.CopyPasteFunction(Of ShapeRange)(Function()
                                                                                      shape.Copy()
                                                                                      Return shapes.PasteSpecial(PpPasteDataType.ppPasteEnhancedMetafile, MsoTriState.msoFalse, "", 0, "", MsoTriState.msoFalse)
                                                                                  End Function)

        End Function

        ''' <summary>
        ''' The title is removed after the per-shape checks, so a titled slide keeps its live title
        ''' even when everything else is frozen.
        ''' </summary>
        Private Shared Function FilterShapeRange(shapes As ShapeRange) As List(Of Shape)

            Dim outputShapes = shapes.ToList()

            Dim shapeToFreezeList = outputShapes.Where(AddressOf IsFreezeCandidate).ToList()
            RemoveTitleShape(shapeToFreezeList, CType(shapes.Parent, Slide))

            Return shapeToFreezeList
        End Function

        ''' <summary>
        ''' Any exception raised while inspecting a shape makes it ineligible instead of aborting
        ''' the whole freeze. AndAlso stops at the first failing check, so later checks are not
        ''' evaluated.
        ''' </summary>
        Private Shared Function IsFreezeCandidate(shape As Shape) As Boolean
            Try
                Return Not IsPicture(shape) AndAlso
                       Not IsHidden(shape) AndAlso
                       Not ShapeDAL.IsTocShape(shape) AndAlso
                       Not IsFooter(shape) AndAlso
                       HasTextOrIsAGroup(shape)
            Catch
                Return False
            End Try
        End Function

        Private Shared Function IsPicture(sh As Shape) As Boolean
            Return sh.Type = MsoShapeType.msoPicture
        End Function

        Private Shared Function IsHidden(sh As Shape) As Boolean
            Return sh.Visible = False.ToMsoTriState()
        End Function

        ''' <summary>
        ''' The placeholder type is checked first, because PlaceholderFormat is only meaningful for
        ''' placeholders. Date, footer, header and slide-number placeholders are never frozen.
        ''' </summary>
        Private Shared Function IsFooter(shape As Shape) As Boolean
            If Not shape.Type = MsoShapeType.msoPlaceholder Then
                Return False
            End If
            Select Case shape.PlaceholderFormat.Type
                Case PpPlaceholderType.ppPlaceholderDate,
                     PpPlaceholderType.ppPlaceholderFooter,
                     PpPlaceholderType.ppPlaceholderHeader,
                     PpPlaceholderType.ppPlaceholderSlideNumber
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Groups pass without a text check; every other shape must have non-empty text.
        ''' </summary>
        Private Shared Function HasTextOrIsAGroup(shape As Shape) As Boolean
            Return IsGroupShape(shape) OrElse Not (String.IsNullOrEmpty(Text(shape)))
        End Function

        Private Shared Sub RemoveTitleShape(availableShapes As List(Of Shape), slide As Slide)
            If Not CBool(slide.Shapes.HasTitle) Then Return
            If availableShapes.Contains(slide.Shapes.Title) Then availableShapes.Remove(slide.Shapes.Title)
        End Sub

        Private Shared Sub SetAsFrozenCopy(sh As Shape)
            AddFrozenTag(sh, "1")
        End Sub

        Private Shared Sub SetAsOriginalShape(sh As Shape)
            AddFrozenTag(sh, "0")
        End Sub

        ''' <summary>
        ''' A shared tag name holds "1" for a frozen picture and "0" for a hidden original;
        ''' GetFrozenTag reads it back.
        ''' </summary>
        Private Shared Sub AddFrozenTag(sh As Shape, value As String)
            sh.Tags.Add("LORVILINSHAPEISFROZEN", value)
        End Sub

        ''' <summary>
        ''' Unlike the selection path, an empty slide or a slide with no candidates is skipped
        ''' silently instead of raising an error.
        ''' </summary>
        Private Shared Sub FreezeSlide(slide As Slide)
            If slide.Shapes.Count = 0 Then
                Log.Info("Freeze: No shapes on slide " & slide.SlideNumber)
                Return
            End If

            Log.Info("Freeze: start on shapes of slide " & slide.SlideNumber)

            Dim slideRange = slide.Shapes.Range
            Dim availableShapes = FilterShapeRange(slideRange)
            If Not availableShapes.Any Then Return

            Dim pixelPerPoint = ComputePptPixelPerPointRatio(slide)
            FreezeAllShapesInSlide(slide, availableShapes, pixelPerPoint)
        End Sub

        ''' <summary>
        ''' Shapes reaching past the slide edge are frozen individually, because the slide-sized
        ''' group picture cannot hold them. Placeholders are replaced in the group by pasted
        ''' duplicates, and the real placeholder is hidden and tagged "0". All other shapes join the
        ''' group unchanged. The duplicates are deleted in Finally whether or not grouping
        ''' succeeded, since the picture has already captured them.
        ''' </summary>
        Private Shared Sub FreezeAllShapesInSlide(ByVal slide As Slide, shapes As List(Of Shape), ByVal pixelPerPoint As Single)
            Dim pres = slide.TryGetParentPresentation()
            Dim slideHeight As Single = pres.PageSetup.SlideHeight
            Dim slideWidth = pres.PageSetup.SlideWidth

            Dim shapesToFreeze = New List(Of Shape)()
            Dim placeholdersCopies = New List(Of Shape)()

            Try
                For Each currentShape As Shape In shapes
                    If ShapeIsOutOfSlide(currentShape, slideHeight, slideWidth) Then
                        FreezeOneShape(currentShape, pixelPerPoint)
                    ElseIf currentShape.Type = MsoShapeType.msoPlaceholder Then
                        Dim placeholderCopy = DuplicatePlaceholder(slide.Shapes, currentShape)
                        currentShape.Visible = False.ToMsoTriState
                        SetAsOriginalShape(currentShape)
                        shapesToFreeze.Add(placeholderCopy)
                        placeholdersCopies.Add(placeholderCopy)
                    Else
                        shapesToFreeze.Add(currentShape)
                    End If
                Next
                FreezeShapesAsGroup(shapesToFreeze, slide, slideHeight, slideWidth, pixelPerPoint)
            Finally
                DeletePlaceholderCopies(placeholdersCopies)
            End Try
        End Sub

        ''' <summary>
        ''' The four corners are rotated about the shape's centre, and the shape counts as out of
        ''' slide if any corner falls outside 0..slideWidth by 0..slideHeight. For example, on a
        ''' 960×540 slide a shape with Left 900, Top 10, a width of 100 and no rotation has a corner
        ''' at x = 1000 and is out.
        ''' </summary>
        Private Shared Function ShapeIsOutOfSlide(shape As Shape, slideHeight As Single, slideWidth As Single) As Boolean
            ' Degrees are converted to radians, and the angle is negated before being passed to
            ' GetCornersCoordinates.
            Dim rot = -shape.Rotation * Math.PI / 180
            Dim height As Double = shape.Height / 2
            Dim width As Double = shape.Width / 2
            Dim centerPoint = (shape.Left + width, shape.Top + height)
            Dim pointsInBox = New (Double, Double)() {(-width, -height), (width, -height), (-width, height), (width, height)}
            Dim cornerCoordinates = GetCornersCoordinates(pointsInBox, centerPoint, rot)
            Dim isOutOfSlide = cornerCoordinates.Any(Function(p) _
                                                        p.Item1 < 0 OrElse
                                                        p.Item1 > slideWidth OrElse
                                                        p.Item2 < 0 OrElse
                                                        p.Item2 > slideHeight)

            Return isOutOfSlide
        End Function

        ''' <summary>
        ''' A plain Paste is used here rather than a metafile paste, so the copy stays an editable
        ''' shape. Single throws unless the paste yields exactly one shape.
        ''' </summary>
        Private Shared Function DuplicatePlaceholder(shapes As Shapes, placeholder As Shape) As Shape
            Return ClipboardAPI.ClipboardWrapper.CopyPasteFunction(Of Shape)(Function()
                                                                                 placeholder.Copy()
                                                                                 Dim copy As Shape = shapes.Paste().ToList().Single()
                                                                                 copy.Left = placeholder.Left ' because of placeholders
                                                                                 copy.Top = placeholder.Top
                                                                                 Return copy
                                                                             End Function)
        End Function

        Private Shared Sub DeletePlaceholderCopies(placeholderCopies As List(Of Shape))
            For Each placeholderCopy As Shape In placeholderCopies
                placeholderCopy.Delete()
            Next
        End Sub

        ''' <summary>
        ''' Two 1×1 markers at the bottom-left and top-right slide corners stretch the group's
        ''' bounds to the whole slide, so the captured picture lines up with the slide. The nested
        ''' Finally blocks undo the work in reverse order, even on failure: ungroup, restore the
        ''' names, then delete the markers.
        ''' </summary>
        Private Shared Sub FreezeShapesAsGroup(shapes As List(Of Shape), slide As Slide, slideHeight As Single, slideWidth As Single, pixelPerPoint As Single)
            Dim pixels = New Shape() {
                    CreatePixel(slide, 0, slideHeight, LorviLinPixelBottom),
                    CreatePixel(slide, slideWidth, 0, LorviLinPixelRight)
                }

            Try
                ' Shape.Group() requires shape names to be unique, which may not always be the case (e.g. if a group was dissolved)
                Dim oldShapeNamesByNewShapeName = RenameShapeAndGetNewNames(shapes)
                Try
                    Dim newGroup = GroupShapes(slide, oldShapeNamesByNewShapeName, pixels)
                    Try
                        FreezeOneShape(newGroup, pixelPerPoint)
                        ' Every shape that went into the group is tagged "0", so UnFreeze can
                        ' reveal it again.
                        SetAsOriginalShapes(shapes)
                    Finally
                        ' Ungrouping returns the members and markers to separate shapes; the
                        ' markers are then deleted by name-independent references in the outer
                        ' Finally.
                        newGroup.Ungroup()
                    End Try
                Finally
                    RestoreShapeNames(shapes, oldShapeNamesByNewShapeName)
                End Try
            Finally
                For Each px In pixels
                    px.Delete()
                Next
            End Try
        End Sub

        ''' <summary>
        ''' This applies the standard 2D rotation matrix to each centre-relative offset and adds the
        ''' centre back. For example, at θ = π/2 the offset (w, −h) maps to (cx + h, cy + w).
        ''' </summary>
        Private Shared Function GetCornersCoordinates(points As IEnumerable(Of (Double, Double)), ByVal center As (Double, Double), ByVal θ As Double) As IEnumerable(Of (Double, Double))
            Dim cosθ = Math.Cos(θ)
            Dim sinθ = Math.Sin(θ)
            Return points.Select(Function(p) New ValueTuple(Of Double, Double)(center.Item1 + p.Item1 * cosθ - p.Item2 * sinθ,
                                                                               center.Item2 + p.Item1 * sinθ + p.Item2 * cosθ))
        End Function

        ''' <summary>
        ''' Coordinates above 1 are pulled back one point so the 1×1 marker lies inside the slide
        ''' edge; 0 stays 0. For example, a slideHeight of 540 yields a top of 539. The fill is
        ''' turned off.
        ''' </summary>
        Private Shared Function CreatePixel(ByVal slide As Slide, ByVal left As Single, ByVal top As Single,
                                            ByVal name As String) As Shape
            If left > 1 Then
                left -= 1
            End If
            If top > 1 Then
                top -= 1
            End If

            Dim pixel As Shape = slide.Shapes.AddShape(MsoAutoShapeType.msoShape10pointStar, left, top, 1, 1)
            pixel.SaferSetName(name, "Unnamed Shape")
            pixel.Fill.Visible = False.ToMsoTriState()

            Return pixel
        End Function

        ''' <summary>
        ''' Names are assigned in list order as LorviLinTemporaryName#0, #1, and so on, which keeps
        ''' them unique. The dictionary maps each new name to the old one for restoration.
        ''' </summary>
        Private Shared Function RenameShapeAndGetNewNames(shapes As List(Of Shape)) As Dictionary(Of String, String)
            Dim oldShapeNamesByNewShapeName = New Dictionary(Of String, String)()
            Dim i As Integer = 0

            For Each currentShape As Shape In shapes
                Dim newName = $"{LorviLinTemporaryName}#{i}"
                oldShapeNamesByNewShapeName(newName) = currentShape.Name
                currentShape.SaferSetName(newName, "Unnamed Shape")
                i += 1
            Next

            Return oldShapeNamesByNewShapeName
        End Function

        ''' <summary>
        ''' The shapes are selected by name: the temporary names plus the two marker names, which
        ''' guarantees at least two shapes for Group. Union removes any duplicate names.
        ''' </summary>
        Private Shared Function GroupShapes(slide As Slide, oldShapeNamesByNewShapeName As Dictionary(Of String, String), pixelsForGrouping As Shape()) As Shape
            Dim newGroup As Shape
            newGroup = slide.Shapes _
                            .Range(
                                   oldShapeNamesByNewShapeName.Keys.
                                       Union(
                                             pixelsForGrouping.Select(Function(s) s.Name)
                                            ).
                                       ToArray()
                                  ).Group()
            Return newGroup
        End Function

        Private Shared Sub SetAsOriginalShapes(shapes As List(Of Shape))
            For Each shp In shapes
                SetAsOriginalShape(shp)
            Next
        End Sub

        ''' <summary>
        ''' Each name is looked up by the shape's current temporary name. A failed lookup or rename
        ''' is swallowed so the remaining shapes still get their names back. The placeholder
        ''' duplicates are also renamed here, before the caller deletes them.
        ''' </summary>
        Private Shared Sub RestoreShapeNames(shapes As List(Of Shape), oldShapeNamesByNewShapeName As Dictionary(Of String, String))
            For Each currentShape As Shape In shapes
                Try
                    currentShape.SaferSetName(oldShapeNamesByNewShapeName(currentShape.Name), "Unnamed Shape")
                Catch
                End Try
            Next
        End Sub

        ''' <summary>
        ''' This undoes freezes on every active slide, regardless of the current selection.
        ''' </summary>
        Friend Shared Sub UnFreeze(ByVal appP As MsPowerPoint.Application)
            Log.Info("UnFreeze: start")

            For Each sli As Slide In ToolsPpt.GetActiveSlidesOrNothing(appP)
                UnFreeze(sli)
            Next
            Log.Info("UnFreeze: success")
        End Sub

        ''' <summary>
        ''' Visible shapes tagged "1" are queued for deletion, and hidden shapes tagged "0" are
        ''' shown again. Exceptions on individual shapes are ignored. The deletions wait until the
        ''' enumeration is finished, so the Shapes collection is not changed while it is being
        ''' iterated.
        ''' </summary>
        Private Shared Sub UnFreeze(s As Slide)
            Dim toDelete As List(Of Shape) = New List(Of Shape)()
            For Each sh As Shape In s.Shapes
                Try
                    ' The MsoTriState visibility converts to Boolean, with msoFalse (0) becoming
                    ' False and msoTrue becoming True.
                    If sh.Visible Then
                        If IsFrozenCopy(sh) Then
                            toDelete.Add(sh)
                        End If
                    Else
                        If IsOriginalShape(sh) Then
                            sh.Visible = True.ToMsoTriState()
                        End If
                    End If
                Catch
                End Try
            Next
            ' delete copies
            For i As Integer = toDelete.Count - 1 To 0 Step -1
                toDelete(i).Delete()
            Next
        End Sub

        Private Shared Function IsFrozenCopy(sh As Shape) As Boolean
            Return GetFrozenTag(sh).Equals("1")
        End Function

        Private Shared Function IsOriginalShape(sh As Shape) As Boolean
            Return GetFrozenTag(sh).Equals("0")
        End Function

        Private Shared Function GetFrozenTag(sh As Shape) As String
            Return sh.Tags("LORVILINSHAPEISFROZEN")
        End Function

        ''' <summary>
        ''' A rectangle with the shape's bounds and only a flat reference fill is laid on top of the
        ''' shape. Both are selected and captured together as one bitmap. The first reference pixel
        ''' gives how far the rendering extends beyond the shape's top-left corner, for example
        ''' because of a thick border. The rectangle is deleted in Finally.
        ''' </summary>
        Private Shared Function ComputeOffsetinPixel(ByVal shape As Shape) As Offset
            ' Add a big rectangle
            Dim sli As Slide = shape.Parent
            Dim sh = sli.Shapes
            Dim rec = sh.AddShape(MsoAutoShapeType.msoShapeRectangle, shape.Left, shape.Top, shape.Width, shape.Height)
            Dim im As Bitmap
            Try
                ' Set Graphic properties
                rec.Line.Visible = False.ToMsoTriState
                rec.SoftEdge.Type = MsoSoftEdgeType.msoSoftEdgeTypeNone
                rec.Shadow.Visible = False.ToMsoTriState
                With rec.Fill
                    .Visible = True.ToMsoTriState
                    .Solid()
                    .ForeColor.RGB = RefColor
                End With
                ' Bring to front
                rec.ZOrder(MsoZOrderCmd.msoBringToFront)

                ' Copy
                Dim app = sli.Application
                Dim win = app.ActiveWindow
                Dim vi = win.View
                ' Selection only works on the slide shown in the active window. The first Select
                ' replaces the selection, and the second one adds the rectangle to it.
                vi.GotoSlide(sli.SlideIndex)
                shape.Select(True.ToMsoTriState)
                rec.Select(False.ToMsoTriState)
                Dim sel = win.Selection

                Dim shapeR As ShapeRange = sel.ShapeRange
                im = ShapeOrShapeRangeToImage(shapeR)

            Finally
                ' remove the rectangle
                rec.Delete()
            End Try

            ' If the capture produced no image or the reference colour is never found, the offset
            ' defaults to 1 pixel on each axis.
            Return FirstRefColorPixelOrDefault(im)
        End Function

        Private Shared Function FirstRefColorPixelOrDefault(tempIm As Bitmap) As Offset
            Dim firstPixel = FirstRefColorPixel(tempIm)
            If firstPixel Is Nothing Then firstPixel = New Offset(1, 1)
            Return firstPixel
        End Function

        ''' <summary>
        ''' A 100×100 point rectangle is copied as a bitmap, and its pixel width minus 2 is divided
        ''' by 100. For example, a 135-pixel-wide image gives a ratio of 1.33.
        ''' </summary>
        Private Shared Function ComputePptPixelPerPointRatio(sli As Slide) As Single
            Dim rec = sli.Shapes.AddShape(MsoAutoShapeType.msoShapeRectangle, 0, 0, 100, 100)
            Try
                Dim tempIm = ShapeOrShapeRangeToImage(rec)
                Dim width As Single = tempIm.Width
                Return (width - 2) / 100
            Finally
                rec.Delete()
            End Try
        End Function

        ''' <summary>
        ''' Copy is called late-bound on either type. A Bitmap copy of the clipboard image is
        ''' returned, or Nothing if the clipboard holds no image.
        ''' </summary>
        Private Shared Function ShapeOrShapeRangeToImage(ByVal sh As Object) As Bitmap
            If Not TypeOf sh Is Shape AndAlso TryCast(sh, ShapeRange) Is Nothing Then Throw New ArgumentException("Shape or ShapeRange expected")
            ClipboardAPI.ClipboardWrapper.ObsoleteRetryAction(Sub() sh.Copy())
            If ClipboardAPI.ClipboardWrapper.ObsoleteRetryFunction(Of Boolean?)(Function() Clipboard.ContainsImage(), True).GetValueOrDefault Then
                Return New Bitmap(ClipboardAPI.ClipboardWrapper.ObsoleteRetryFunction(Function() Clipboard.GetImage(), True))
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' The scan runs column by column, so the match returned is the topmost one in the leftmost
        ''' column that contains the colour. For example, a hit at x = 2, y = 3 gives Top 3 and Left
        ''' 2.
        ''' </summary>
        Private Shared Function FirstRefColorPixel(ByVal im As Bitmap) As Offset
            If im Is Nothing Then Return Nothing
            Dim width As Integer = im.Size.Width
            Dim height As Integer = im.Size.Height
            Dim i As Integer = 0
            Do While i < width
                Dim j As Integer = 0
                Do While j < height
                    If (im.GetPixel(i, j).ToArgb() And &HFFFFFF) = RefColor Then
                        Return New Offset(j, i)
                    End If

                    j += 1
                Loop

                i += 1
            Loop

            Return Nothing
        End Function
    End Class
End Namespace
