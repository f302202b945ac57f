' Replaces the dynamic shape parts of a presentation or a single slide, using either image files
' or shapes from a library cache. ShapePartToShape resolves a shape part id to a library id, then
' to a cached stored shape, and logs an error and returns Nothing when either step misses.
' ShapePartsReplacer finds the shape parts, updates the status text with a running count, and
' sends each replacement through the main-thread dispatcher. An image path mapped to a part takes
' precedence over the library. A special marker value deletes the placeholder instead of filling
' it.
Imports System.IO
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.Shape
Imports LorviLin.Engine.PowerPoint.DynamicParts.ShapeParts
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace PowerPoint.TemplateWizard.PresentationGeneration.ShapeEdition
    Public Class ShapePartToShape
        Implements IShapePartToShape
        ''' <summary>
        ''' Maps a shape part id to a library shape id. The value may be Nothing, which is treated
        ''' the same as a missing entry.
        ''' </summary>
        Private ReadOnly _shapePartIdToShapeIds As Dictionary(Of String, String)
        Private ReadOnly _shapesById As Dictionary(Of String, ICache(Of IStoredShape))

        Public Sub New(shapePartIdToShapeIds As Dictionary(Of String, String),
                       shapesById As Dictionary(Of String, ICache(Of IStoredShape)))
            ' Shape part ids are matched without regard to case. Library ids in _shapesById still
            ' use the comparer of the dictionary that was passed in.
            _shapePartIdToShapeIds = shapePartIdToShapeIds.ToCaseInsensitiveDictionary
            _shapesById = shapesById
        End Sub

        Public Function GetLibraryShape(shapePartId As String) As ICache(Of IStoredShape) _
            Implements IShapePartToShape.GetLibraryShape
            Dim shapePartLibraryId As String = Nothing
            ' If an entry exists but its value is Nothing, the code logs the "no corresponding
            ' shape" error rather than the "no shape in the library" error.
            If _shapePartIdToShapeIds.TryGetValue(shapePartId, shapePartLibraryId) AndAlso
             shapePartLibraryId IsNot Nothing Then
                Dim shape As ICache(Of IStoredShape) = Nothing
                If _shapesById.TryGetValue(shapePartLibraryId, shape) Then
                    Return shape
                Else
                    Log.Error($"Template Wizard: no shape in the library with id {shapePartLibraryId}")
                End If
            Else
                Log.Error($"Template Wizard: no corresponding shape found for shape part {shapePartId}")
            End If
            Return Nothing
        End Function
    End Class

    Public Class ShapePartsReplacer
        Private ReadOnly _shapeIdToLibraryShape As IShapePartToShape
        ''' <summary>
        ''' Values are either image file paths or the marker "CloneToDelete". Keys are compared
        ''' case-insensitively.
        ''' </summary>
        Private ReadOnly _shapeIdToSourceImagePath As Dictionary(Of String, String)
        Private ReadOnly _mainThreadDispatcher As IThreadDispatcher
        Private ReadOnly _statusDisplay As IStatusDisplay

        Public Sub New(shapeIdToLibraryShape As IShapePartToShape, shapeIdToSourceImagePath As Dictionary(Of String, String),
                       statusDisplay As IStatusDisplay, mainThreadDispatcher As IThreadDispatcher)
            _shapeIdToLibraryShape = shapeIdToLibraryShape
            _shapeIdToSourceImagePath = shapeIdToSourceImagePath.ToCaseInsensitiveDictionary
            _mainThreadDispatcher = mainThreadDispatcher
            _statusDisplay = statusDisplay
        End Sub

        Public Sub Replace(presentation As Presentation)
            _statusDisplay.Details = Language.Messages.TemplateWizard.WaitForm.AnalysingTemplateDetails
            Dim shapeParts = ShapePartsFinder.GetShapeParts(presentation)
            ReplaceShapeParts(shapeParts)
        End Sub

        ''' <summary>
        ''' Unlike the presentation overload, this one leaves the status detail text unchanged
        ''' before the loop starts.
        ''' </summary>
        Public Sub Replace(slide As Slide)
            Dim shapeParts = ShapePartsFinder.GetShapePartsFromSlide(slide).ToList
            ReplaceShapeParts(shapeParts)
        End Sub

        Private Sub ReplaceShapeParts(shapeParts As List(Of ShapePart))
            If shapeParts.Any Then
                Log.Info("Template Wizard: updating pictures")
            End If
            Dim shapePartCounter = 0
            For Each shapePart In shapeParts
                shapePartCounter += 1
                ' For example, the third of five parts formats the message with 3 and 5. The count
                ' is taken before any replacement runs.
                _statusDisplay.Details =
                    String.Format(Language.Messages.TemplateWizard.WaitForm.ReplaceShapePartsDetails, shapePartCounter,
                                  shapeParts.Count)
                ' The status text is set on the calling thread, while each replacement itself goes
                ' through the dispatcher.
                _mainThreadDispatcher.Dispatch(Sub() Me.TryReplaceShapePart(shapePart))
            Next
        End Sub

        Private Sub TryReplaceShapePart(shapePart As ShapePart)
            Dim sourceImagePath As String = GetSourceImagePath(shapePart.Id)
            ' With no image path and no library mapper, the part is left unchanged and nothing is
            ' logged.
            If sourceImagePath Is Nothing Then
                If _shapeIdToLibraryShape IsNot Nothing Then
                    ReplaceShapeFromLibraryPart(shapePart)
                End If
            Else
                ' Failures in deletion or replacement are logged and not rethrown, so the
                ' remaining parts are still processed.
                Try
                    If sourceImagePath = "CloneToDelete" Then
                        'Remove empty place holders created to be cloned when not filled
                        shapePart.DeletePlaceholder()
                    Else
                        Dim f As FileInfo = (New FileSystemPath(sourceImagePath)).GetFileInfo()
                        ' A missing file is logged, and the existing shape is left in place.
                        If f.Exists Then
                            shapePart.ReplaceShapePart(f.FullName)
                        Else
                            Log.Error($"Template Wizard: missing file {sourceImagePath} for {shapePart.Id}")
                        End If
                    End If
                Catch ex As Exception
                    Log.Error($"Template Wizard: failed to replace shape part {shapePart.Id} with {sourceImagePath}", ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing for an unknown key, which sends the caller down the library fallback.
        ''' </summary>
        Protected Function GetSourceImagePath(key As String) As String
            Return _shapeIdToSourceImagePath.GetValueOrDefault(key)
        End Function

        Private Sub ReplaceShapeFromLibraryPart(shapePart As ShapePart)
            Dim storedShape = _shapeIdToLibraryShape.GetLibraryShape(shapePart.Id)
            ' This covers both lookup failures inside GetLibraryShape, each of which has already
            ' logged its own, more specific error.
            If storedShape Is Nothing Then
                Log.Error(
                    $"Template Wizard: no corresponding image or shape from library found for shape part {shapePart.Id}")
            Else
                shapePart.ReplaceShapePart(storedShape)
            End If
        End Sub
    End Class
End Namespace
