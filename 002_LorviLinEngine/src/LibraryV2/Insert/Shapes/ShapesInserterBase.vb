' Base for inserting cached library items into the current PowerPoint presentation, with loading
' and pasting left to subclasses through InsertShape, LoadShapeAndWrapPasteOperation and
' InsertIntoMaster. The constructor fixes the destination slides from the current selection, and
' the protected helpers paste clipboard content onto each of them or onto the slide masters
' through MasterShapeController. Insert runs each item through tracking, the subclass insertion
' and the insertion counter, then selects the results. InsertAndResizeInPowerPoint reuses that
' path to turn the first inserted shape into a background or fill, and InsertAndReplace swaps one
' existing shape for a single item.
Imports System.IO
Imports System.IO.Compression
Imports System.Collections.ObjectModel
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.Shape
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.PowerpointToolbox.ShapeLibrary
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.WindowsAPI
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Information
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.LibraryV2.Tracking
Imports LorviLin.Common.Language
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Insert.Shapes
    Friend MustInherit Class ShapesInserterBase(Of T As IStoredItem)
        Implements IItemsInserter

        ''' <summary>
        ''' Items to insert; InsertAndReplace and the picture path of InsertAndResizeInPowerPoint
        ''' require it to hold exactly one element.
        ''' </summary>
        Private ReadOnly _cachedShapes As IEnumerable(Of ICache(Of T))
        ''' <summary>
        ''' Captured once at construction, so later selection changes do not move the paste targets;
        ''' Nothing outside PowerPoint.
        ''' </summary>
        Private ReadOnly _destinationSlides As List(Of Slide)
        Private ReadOnly _masterShapesController As MasterShapeController(Of T) = New MasterShapeController(Of T)()

        Protected MustOverride Function InsertShape(cachedShape As ICache(Of T)) As List(Of Shape)

        Protected MustOverride Function LoadShapeAndWrapPasteOperation(Of TR)(cachedShape As ICache(Of T), pasteFunction As Func(Of TR)) As TR

        Protected MustOverride Sub InsertIntoMaster(cachedShape As ICache(Of T))

        Public Sub New(cachedShape As ICache(Of T))
            Me.New(New ICache(Of T)() {cachedShape})
        End Sub

        Public Sub New(cachedShapes As IEnumerable(Of ICache(Of T)))
            _cachedShapes = cachedShapes
            ' Slides are looked up only when there is something to insert, so an empty item list
            ' neither reads the selection nor raises the no-slide-selected error.
            _destinationSlides = If(_cachedShapes.Any(), GetSlidesOrNothing(), New List(Of Slide)())
        End Sub

        Public Sub Insert() Implements IItemsInserter.Insert
            InsertShapes()
        End Sub

        Private Function InsertShapes() As List(Of Shape)
            Dim shapes As New List(Of Shape)()
            For Each canchedShape In _cachedShapes
                Dim insertedShapes = InsertAndTrack(canchedShape)
                ' A subclass may return Nothing for an item; that item adds no shapes and the rest
                ' of the batch continues.
                If insertedShapes Is Nothing Then Continue For
                shapes.AddRange(insertedShapes)
            Next

            If Engine.IsPowerPoint Then
                ' In slide sorter or notes page view the shapes are already inserted but are not
                ' selected, and Nothing is returned instead of the list, so callers must allow for
                ' it.
                If IsViewTypeSlideSorterOrNotePage() Then
                    Return Nothing
                End If
                SelectShapesInPowerPoint(shapes)
            End If

            Return shapes
        End Function

        Private Shared Function IsViewTypeSlideSorterOrNotePage() As Boolean
            Dim presentation = Engine.PowerPoint.Application.ActivePresentation
            Dim window = presentation.TryGetActiveWindow()
            Dim activePane As Pane = window.ActivePane
            Dim viewType As PpViewType = activePane.ViewType
            Return viewType = PpViewType.ppViewSlideSorter OrElse viewType = PpViewType.ppViewNotesPage
        End Function

        Private Function InsertAndTrack(cachedShape As ICache(Of T)) As List(Of Shape)
            Try
                Track(cachedShape)
                Dim shapes As List(Of Shape) = InsertShape(cachedShape)
                ' Tracking runs before insertion, so a failed attempt is still tracked, whereas
                ' the counter only rises after InsertShape returns.
                NinjectKernel.[Get](Of IInsertionsCounter)().IncrementCounter(cachedShape.StoredItem)
                Return shapes
            Catch ex As ErrorMessageException
                ' Errors that already carry a user message pass through unchanged; anything else
                ' is wrapped with the item's name so the message says which item failed.
                Throw
            Catch ex As Exception
                Throw New ErrorMessageException(String.Format(Messages.LibraryV2.Insert.CouldNotInsertShape, cachedShape.StoredItem.Name), ex)
            End Try
        End Function

        Private Shared Sub Track(cachedShape As ICache(Of T))
            NinjectKernel.[Get](Of ILibraryInsertionTracking)().TrackInsertion(cachedShape)
        End Sub

        Private Shared Function GetSlidesOrNothing() As List(Of Slide)
            If Not Engine.IsPowerPoint Then
                Return Nothing
            End If
            Dim selection = ToolsPpt.GetActiveSlidesOrNothing(Engine.PowerPoint.Application)
            ' Inside PowerPoint a missing slide selection is raised at construction, before
            ' anything is pasted.
            If selection Is Nothing Then Throw New ImpossibleActionMessageException(Messages.PowerPoint.NoSlideSelected)
            Return selection.ToList()
        End Function

        Private Sub SelectShapesInPowerPoint(insertedShapes As List(Of Shape))
            ' With more than one destination slide the selection is left as the paste made it,
            ' since the shapes span several slides.
            If _destinationSlides Is Nothing OrElse _destinationSlides.Count > 1 Then Return

            Dim canSelection = True.ToMsoTriState()
            For Each shape In insertedShapes
                shape.Select(canSelection)
                ' The first Select passes true to replace the current selection and later calls
                ' pass false to add to it, so for shapes A, B and C all three end up selected.
                If canSelection = True.ToMsoTriState() Then canSelection = False.ToMsoTriState()
            Next
        End Sub

        ''' <summary>
        ''' Fits the first inserted shape to the first selected slide or shape: pictures and
        ''' graphics become an image fill, other shapes are sent to the back and resized. The target
        ''' slide and shape are read before the selection is cleared, and only the first slide is
        ''' reselected.
        ''' </summary>
        Public Sub InsertAndResizeInPowerPoint()
            Dim winApp = Engine.PowerPoint.Application
            Dim window = winApp.TryGetActiveWindow()
            Dim firstSlide = window.Selection.SaferSlides().FirstOrDefault()
            Dim firstShape = If(window.Selection.HasShapes(), GetFirstSelectedShape(window), Nothing)
            winApp.TryGetSelection().Unselect()
            If firstSlide IsNot Nothing Then firstSlide.Select()
            Dim insertedShape = InsertShapes()?.FirstOrDefault()
            If insertedShape Is Nothing Then Return
            If insertedShape.Type = MsoShapeType.msoPicture OrElse insertedShape.IsGraphics() Then
                insertedShape.Delete()
                ' The pasted picture is discarded and the image is taken from the item's data file
                ' instead; the cast needs the item type to be IStoredShape and Single needs
                ' exactly one item.
                Dim imageFile As FileInfo = ExtractImageFile(DirectCast(CObj(_cachedShapes.Single()), ICache(Of IStoredShape)))
                If firstShape Is Nothing Then
                    If firstSlide IsNot Nothing Then InsertAndResize.SetBackground(firstSlide, imageFile)
                Else
                    ' Grouped shapes and SmartArt are refused with a warning; the inserted picture
                    ' is already deleted, so nothing is left behind.
                    If CannotInsertAndResizeOn(firstShape) Then Return
                    InsertAndResize.SetBackground(firstShape, imageFile)
                End If
            Else
                If firstShape Is Nothing Then
                    InsertAndResize.SendToBackgroundAndResize(insertedShape, firstSlide)
                Else
                    InsertAndResize.SendToBackgroundAndResize(insertedShape, firstShape)
                End If
            End If
        End Sub

        Private Shared Function CannotInsertAndResizeOn(shape As Shape) As Boolean
            If shape.IsGroupShape() OrElse shape.IsPartOfGroup() Then
                Dim warning = New WarningService()
                warning.DisplayWarningWindow(Messages.LibraryV2.Insert.CannotInsertAndResizeOnGroupedShape, Messages.Common2.[Error])
                Return True
            ElseIf shape.HasSmartArt.ToBoolean() Then
                Dim warning = New WarningService()
                warning.DisplayWarningWindow(Messages.LibraryV2.Insert.CannotInsertAndResizeOnSmartArt, Messages.Common2.[Error])
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Opens the item's data file as a zip archive and takes the first entry whose name ends
        ''' with one of these extensions, compared case-insensitively, so both image1.png and
        ''' IMAGE1.PNG match; an archive with no such entry raises an exception.
        ''' </summary>
        Private Shared Function ExtractImageFile(cachedShape As ICache(Of IStoredShape)) As FileInfo
            Dim imageExtensions = New String() {"emf", "wmf", "jpg", "jpeg", "jfif", "jpe", "png", "bmp", "dib", "rle", "gif", "emz", "wmz", "tif", "tiff", "svg", "ico", "avif", "webp"}
            Dim shapeFile = cachedShape.GetCacheFolder().ToStructuredPath().Combine(cachedShape.StoredItem.DataFileName)
            Using fileStream = New FileStream(shapeFile.PathAsString, FileMode.Open)
                Using archive = New ZipArchive(fileStream, ZipArchiveMode.Update)
                    Dim entries As ReadOnlyCollection(Of ZipArchiveEntry) = archive.Entries
                    Dim imageEntry As ZipArchiveEntry = entries.FirstOrDefault(Function(entry) imageExtensions.Any(Function(imageExtension) entry.Name.EndsWith("." & imageExtension, StringComparison.OrdinalIgnoreCase)))
                    If imageEntry Is Nothing Then Throw New Exception("Could not find image in shape file")
                    ' The entry is written over a fresh temporary file, and that file is returned
                    ' as the fill image.
                    Dim createTempFileInfo As FileInfo = LorviLin.Common.Config.FileSystem.CreateTempFileInfo("", False)
                    Dim destinationFileName As String = createTempFileInfo.ToStructuredPath().PathAsString
                    imageEntry.ExtractToFile(destinationFileName, True)
                    Return createTempFileInfo
                End Using
            End Using
        End Function

        Private Function GetFirstSelectedShape(window As DocumentWindow) As Shape
            Dim selection As Selection = window.Selection
            Dim shapeRange As ShapeRange = selection.ShapeRange
            Return shapeRange(1)
        End Function

        ''' <summary>
        ''' Pastes the single item in place of an existing shape. The old shape is deleted only
        ''' after the new one is placed and tagged, because PasteOnShape reads its position, z-order
        ''' and width; unlike InsertAndTrack, every failure here, ErrorMessageException included, is
        ''' wrapped with the item's name.
        ''' </summary>
        Public Function InsertAndReplace(shape As Shape, shapes As Microsoft.Office.Interop.PowerPoint.Shapes) As Shape
            Dim canchedShape = _cachedShapes.Single()
            Track(canchedShape)
            Dim pastedShape As Shape

            Try
                pastedShape = LoadShapeAndWrapPasteOperation(canchedShape, Function() PasteOnShape(shape, shapes))
                TagShape(canchedShape, pastedShape)
                shape.Delete()
                Return pastedShape
            Catch ex As Exception
                Throw New ErrorMessageException(String.Format(Messages.LibraryV2.Insert.CouldNotInsertShape, canchedShape.StoredItem.Name), ex)
            End Try
        End Function

        Private Function PasteOnShape(shapeToDelete As Shape, shapes As Microsoft.Office.Interop.PowerPoint.Shapes) As Shape
            Dim shape = TryPaste(shapes)
            shape.Left = shapeToDelete.Left
            shape.Top = shapeToDelete.Top
            ' Uses the old shape's z-order position plus one as the target when sending the new
            ' shape backward.
            shape.SendBackwardUntil(shapeToDelete.ZOrderPosition + 1)
            Dim isAspectRatioLocked As MsoTriState = shapeToDelete.LockAspectRatio
            ' With the aspect ratio locked, setting the width scales the height too: a pasted 200
            ' by 100 shape set to width 300 becomes 300 by 150. The lock is then set to the old
            ' shape's setting.
            shape.LockAspectRatio = True.ToMsoTriState()
            shape.Width = shapeToDelete.Width
            shape.LockAspectRatio = isAspectRatioLocked
            Return shape
        End Function

        ''' <summary>
        ''' Pastes the clipboard once per destination slide and returns one shape per slide in slide
        ''' order; the flag switches to the ribbon Paste command.
        ''' </summary>
        Protected Function PasteInSlides(Optional pastingTableIn2010 As Boolean = False) As List(Of Shape)
            Dim shapesList As List(Of Shape) = New List(Of Shape)()

            For Each slide In _destinationSlides

                If pastingTableIn2010 Then
                    shapesList.Add(TryPasteThroughMsoCommand(slide))
                Else
                    shapesList.Add(TryPaste(slide.Shapes))
                End If
            Next

            Return shapesList
        End Function

        Private Shared Function TryPasteThroughMsoCommand(slide As Slide) As Shape
            ' The Paste command pastes onto the selected slide, so the slide is selected first and
            ' pending events are processed before the pasted shapes are read back from the window
            ' selection with retries.
            slide.Select()
            Engine.PowerPoint.Application.CommandBars.ExecuteMso("Paste")
            Engine.Instance.DoEvents(True)

            Dim hasSelection As Func(Of ShapeRange) = Function()
                                                          Dim selection = Engine.PowerPoint.Application.ActiveWindow.Selection
                                                          Return selection.ShapeRange
                                                      End Function

            Return ClipboardWrapper.ObsoleteRetryFunction(Of ShapeRange)(hasSelection, True)(1)
        End Function

        Private Shared Function TryPaste(slideShapes As Microsoft.Office.Interop.PowerPoint.Shapes) As Shape
            Try
                Dim selection = ClipboardWrapper.ObsoleteRetryFunction(Of ShapeRange)(AddressOf slideShapes.Paste, True)
                Return selection(1)
            Finally
                ToolsPpt.NaR(slideShapes)
            End Try
        End Function

        Public Sub InsertOrRemoveFromMaster()
            For Each cachedShape In _cachedShapes
                ' Each item toggles on its own: if its tagged shape is on the active slide's
                ' master it is removed from every master, otherwise the subclass inserts it. The
                ' action is recorded before the toggle.
                StatsTracker.TrackSingleAction(LorviLinActions.LibInsertOrRemoveShapeFromMaster, New CachedItemMetadata(cachedShape))
                If _masterShapesController.IsInMask(cachedShape) Then
                    _masterShapesController.RemoveFromMask(cachedShape)
                Else
                    InsertIntoMaster(cachedShape)
                End If
            Next
        End Sub

        ''' <summary>
        ''' For use from InsertIntoMaster with the item already on the clipboard; only masters that
        ''' lack the item receive a shape.
        ''' </summary>
        Protected Function PasteToMaster(cachedShape As ICache(Of T)) As List(Of Shape)
            Return _masterShapesController.AddToMask(cachedShape)
        End Function

        Protected Overridable Sub TagShapes(cachedShape As ICache(Of T), shapes As List(Of Shape))
            For Each item In shapes
                TagShape(cachedShape, item)
            Next
        End Sub

        Private Shared Sub TagShape(cachedShape As ICache(Of T), shape As Shape)
            Dim storedShape = cachedShape.StoredItem
            Dim distantPath = cachedShape.CachedStorageUnit.DistantPath.PathAsString
            TagShape(shape, storedShape, distantPath)
        End Sub

        ''' <summary>
        ''' Saves the item's Id, last modification date, name, last editor and distant path on the
        ''' shape through ShapeEditionInfo; being public and shared, it can tag a shape without a
        ''' cache entry.
        ''' </summary>
        Public Shared Sub TagShape(shape As Shape, storedShape As T, distantPath As String)
            Dim shapeEditionInfo = New ShapeEditionInfo(storedShape.Id, storedShape.LastModificationDate, storedShape.Name, storedShape.LastEditor, distantPath)
            shapeEditionInfo.Save(shape)
        End Sub
    End Class
End Namespace
