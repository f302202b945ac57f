' Anonymizes a copy of a PowerPoint presentation by replacing text with Lorem ipsum and pictures
' with a fixed image, and by deleting slide comments. Anonymizer.Anonymize first asks CopyCreator
' for a presentation to work on, then walks slide masters, custom layouts and slides, and each
' shape list goes through ReplaceInShape. ReplaceInShape sends tables, pictures, groups and other
' shapes to their own handlers, and picture replacement may return a new shape that group handling
' then regroups. CopyCreator either saves a numbered "_Anonymized" copy and opens it, or, for an
' HTTPS document, prompts the user to save under a suffixed name and hands back the same object.
Imports System.IO
Imports System.Runtime.InteropServices
Imports LorviLin.Common
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports Microsoft.Office.Interop.PowerPoint
Imports Shape = Microsoft.Office.Interop.PowerPoint.Shape
Imports Microsoft.Office.Core
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.Anonymizing
''' <summary>
''' Owns the picture replacer, which is released through Dispose, so instances should be disposed
''' after use.
''' </summary>
Friend Class Anonymizer
    Implements IDisposable

    Protected ReadOnly _pictureReplacer As PictureReplacer
    Protected ReadOnly _textReplacer As TextReplacer

    Protected ReadOnly _reporter As IReporter

    Protected Const LoremIpsum =
              "Lorem ipsum dolor sit amet, consectetur adipiscing elit. Aliquam sit amet magna quam. Quisque commodo ligula vel elit sollicitudin molestie quis eget orci. Nullam consectetur rutrum aliquam. Integer massa velit, scelerisque a erat eget, ullamcorper lacinia tellus. Quisque dignissim suscipit augue a sodales. Aenean lectus leo, mattis sed quam vitae, dapibus ultricies nulla. Nam in lectus arcu. Morbi tortor ligula, ultricies sit amet orci nec, volutpat feugiat purus."

    ''' <summary>
    ''' The picture replacer gets an embedded image resource name and a new temp file; the text
    ''' replacer gets the Lorem ipsum constant as its replacement text.
    ''' </summary>
    Public Sub New(ByVal reporter As IReporter)
        _reporter = reporter

        _pictureReplacer = New PictureReplacer("LorviLin.Engine.confidential.png", Common.Config.FileSystem.CreateTempFileInfo("", False))
        _textReplacer = New TextReplacer(LoremIpsum)
    End Sub


#Region "Anonymize Methods (public and private)"

    ''' <summary>
    ''' Nothing happens when no copy is obtained, for example when the user declines the save
    ''' prompt. The copy is saved even after a failed pass, and the reporter receives the success
    ''' flag.
    ''' </summary>
    Public Sub Anonymize(ByVal presentation As Presentation)
        Dim anonymizedPresentation As Presentation = CopyCreator.SaveAndOpenCopy(presentation)
        If anonymizedPresentation IsNot Nothing Then
            Dim presentationSuccessfullyAnonymized As Boolean = AnonymizePresentation(anonymizedPresentation)
            anonymizedPresentation.Save()
            _reporter.ReportToUser(presentationSuccessfullyAnonymized)
        End If
    End Sub

    ''' <summary>
    ''' Masters, then layouts, then slides are processed. Any exception escaping a stage aborts the
    ''' remaining stages and yields False. Errors inside individual shapes are swallowed in
    ''' ReplaceInShape, so they don't reach this handler.
    ''' </summary>
    Private Function AnonymizePresentation(ByVal presentation As Presentation) As Boolean
        Try
            Dim designs As List(Of Design) = presentation.DesignsList
            ReplaceInDesigns(designs)

            Dim layouts As List(Of CustomLayout) = presentation.LayoutsList(False)
            ReplaceInLayouts(layouts)

            Dim slides As List(Of Slide) = presentation.SlideList
            ReplaceInSlides(slides)

            Return True
        Catch ex As Exception
            Log.Error($"{NameOf(AnonymizePresentation)} : {presentation.Name} couldn't be anonymized", ex)
            Return False
        End Try
    End Function

    Private Sub ReplaceInDesigns(ByVal designs As List(Of Design))
        Dim masters As List(Of Master) = designs.Select(Function(design) design.SlideMaster).ToList()
        ReplaceInMasters(masters)
    End Sub

    Private Sub ReplaceInMasters(ByVal masters As List(Of Master))
        For Each master In masters
            Dim shapes As Shapes = master.Shapes
            ReplaceInShapes(shapes)
        Next
    End Sub

    Private Sub ReplaceInLayouts(ByVal layouts As List(Of CustomLayout))
        For Each layout As CustomLayout In layouts
            Dim shapes As Shapes = layout.Shapes
            ReplaceInShapes(shapes)
        Next
    End Sub

    Private Sub ReplaceInSlides(ByVal slides As List(Of Slide))
        For Each slide In slides
            Dim shapes As Shapes = slide.Shapes
            ReplaceInShapes(shapes)
            DeleteComments(slide)
            ReplaceNotes(slide)
        Next
    End Sub

    ''' <summary>
    ''' Deletes from the last index down to 1, so each deletion leaves the lower, still-pending
    ''' indices valid. Counting upward would skip every other comment.
    ''' </summary>
    Private Sub DeleteComments(ByVal slide As Slide)
        Dim comments = slide.Comments
        For i As Integer = comments.Count To 1 Step -1
            Dim comment = comments.Item(i)
            comment.Delete()
        Next
    End Sub

    ''' <summary>
    ''' A failure on a notes page is logged with the slide index and does not stop the remaining
    ''' slides.
    ''' </summary>
    Private Sub ReplaceNotes(ByVal slide As Slide)
        If slide.HasNotesPage Then
            Try
                Dim slideRange = slide.NotesPage
                Dim shapes As Shapes = slideRange.Shapes
                ReplaceInShapes(shapes)
            Catch ex As Exception
                Dim slideIndex As Integer = slide.SlideIndex
                Log.Error($"Could not replace Notes from Slide {slideIndex}", ex)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Loops over a list snapshot rather than the live collection. The picture replacer is handed
    ''' the same collection and may return a different shape.
    ''' </summary>
    Private Sub ReplaceInShapes(ByVal shapes As Shapes)
        Dim shapeList As List(Of Shape) = shapes.ToList()
        For Each shape As Shape In shapeList
            ReplaceInShape(shape, shapes)
        Next
    End Sub

    ''' <summary>
    ''' Returns the shape that now stands in its place: the picture replacer's result for pictures,
    ''' otherwise the input. Any exception is ignored, and the original shape is returned.
    ''' </summary>
    Private Function ReplaceInShape(ByVal shape As Shape, ByVal shapes As Shapes) As Shape
        Try
            Dim shapeType As MsoShapeType = shape.Type
            ' A placeholder is classified by its contained type, so a picture or table placeholder
            ' gets the same handling as a plain picture or table.
            If shapeType = MsoShapeType.msoPlaceholder Then
                shapeType = shape.PlaceholderFormat.ContainedType
            End If
            Select Case shapeType
                Case MsoShapeType.msoTable
                    ReplaceInTable(shape.Table)
                Case MsoShapeType.msoPicture
                    Return _pictureReplacer.ReplacePowerPointPictureShape(shape, shapes)
                Case MsoShapeType.msoGroup
                    ReplaceInGroup(shape, shapes)
                Case Else
                    _textReplacer.Replace(shape)
            End Select
        Catch
        End Try
        Return shape
    End Function

#Region "ReplaceInTable"

    ''' <summary>
    ''' Each cell's shape goes to the text replacer, since table text isn't reached through the
    ''' table shape itself.
    ''' </summary>
    Private Sub ReplaceInTable(ByVal table As Table)
        Dim rows As Rows = table.Rows
        ReplaceInRows(rows)
    End Sub

    Private Sub ReplaceInRows(ByVal rows As Rows)
        For Each row As Row In rows
            ReplaceInRow(row)
        Next
    End Sub

    Private Sub ReplaceInRow(ByVal row As Row)
        Dim cells As CellRange = row.Cells
        For Each cell As Cell In cells
            ReplaceInCell(cell)
        Next
    End Sub

    Private Sub ReplaceInCell(ByVal cell As Cell)
        Dim shape As Shape = cell.Shape
        _textReplacer.Replace(shape)
    End Sub

#End Region

#Region "ReplaceInGroup"

    ''' <summary>
    ''' Items are read by 1-based position, passed as Object because the COM indexer takes either an
    ''' index or a name. names collects every resulting shape name; newNames collects only those
    ''' whose shape was swapped by ReplaceInShape. Any regrouping failure is ignored.
    ''' </summary>
    Private Sub ReplaceInGroup(ByVal shapeGroup As Shape, ByVal shapes As Shapes)
        Dim groupItems As GroupShapes = shapeGroup.GroupItems
        Dim numberOfItems As Integer = groupItems.SaferCount
        Dim shapesInGroup As New List(Of Shape)
        For i = 1 To numberOfItems
            Dim shapeInGroup As Shape = groupItems(CObj(i))
            shapesInGroup.Add(shapeInGroup)
        Next
        Dim names As New List(Of String)
        Dim newNames As New List(Of String)


        For Each shp In shapesInGroup
            Dim newShape = ReplaceInShape(shp, shapes)
            names.Add(newShape.Name)
            If newShape IsNot shp Then
                newNames.Add(newShape.Name)
            End If
        Next

        Try
            TryToRegroup(shapeGroup, shapes, names, newNames)
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Regrouping runs only if at least one item was replaced. If the group still holds more than
    ''' one item, it is ungrouped and those names join the replaced names before grouping. For
    ''' example, if one of three items was replaced and the group still holds two, the new name plus
    ''' the two ungrouped names are grouped. Otherwise the range of all recorded names is grouped.
    ''' </summary>
    Public Sub TryToRegroup(ByVal shapeGroup As Shape, ByVal shapes As Shapes, ByVal names As List(Of String), ByVal newNames As List(Of String))
        If newNames.Any() Then
            Dim shapeRange As ShapeRange

            If shapeGroup.GroupItems.SaferCount > 1 Then
                Dim ungroup = shapeGroup.Ungroup()

                For Each obj In ungroup
                    newNames.Add(obj.Name)
                Next

                shapeRange = shapes.Range(newNames.ToArray)
            Else
                shapeRange = shapes.Range(names.ToArray)
            End If

            shapeRange.Group()
        End If

    End Sub

#End Region

#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        _pictureReplacer.Dispose()
    End Sub

End Class

''' <summary>
''' Chooses and opens the presentation that the anonymizer will modify.
''' </summary>
Friend Class CopyCreator
    Protected Const MaxNumberOfAnonymizedDocuments = 100
    Protected Const AnonymizedFileSuffix = "_Anonymized"

    ''' <summary>
    ''' Returns Nothing if the user won't save a never-saved document. For an HTTPS document no side
    ''' copy is made: the user is prompted to save under a suffixed name, and the same presentation
    ''' object is returned.
    ''' </summary>
    Public Shared Function SaveAndOpenCopy(ByVal presentation As Presentation) As Presentation
        ' If the document was never saved, prompt to save it
        If Not ToolsPpt.PromptSaveAsIfNeverSaved(presentation) Then Return Nothing

        Dim documentFullName As String = presentation.FullName
        If PathHelper.IsHttps(documentFullName) Then
            SavePresentationAs(presentation, documentFullName)
            Return presentation
        End If

        Dim anonymizedPresentationFullName As String = GetAnonymizedPresentationFullname(documentFullName)
        If anonymizedPresentationFullName Is Nothing Then Return Nothing

        Return CreateAndOpenCopy(presentation, anonymizedPresentationFullName)
    End Function

#Region "Create Temporary file"

    ''' <summary>
    ''' The suggested name keeps the extension: "Deck.pptx" becomes "Deck_Anonymized.pptx".
    ''' Declining or failing the save raises a user-facing error.
    ''' </summary>
    Private Shared Sub SavePresentationAs(ByVal presentation As Presentation, ByVal presentationPath As String)
        Dim fileNameWithoutExtension As String = Path.GetFileNameWithoutExtension(presentationPath)
        Dim extension As String = Path.GetExtension(presentationPath)
        Dim saveSuccessful As Boolean = ToolsPpt.PromptUserToSave(presentation, fileNameWithoutExtension & AnonymizedFileSuffix & extension)
        If saveSuccessful = False Then Throw New Exceptions.ErrorMessageException(Messages.Instance.Common.IO.DocumentCouldNotBeSaved)
    End Sub

    ''' <summary>
    ''' SaveCopyAs writes the copy without changing the open original, and the copy is then opened
    ''' editable and in a window. Any failure is rethrown as a generic user-facing error that
    ''' carries the original exception.
    ''' </summary>
    Private Shared Function CreateAndOpenCopy(ByVal presentation As Presentation, ByVal tempFileName As String) As Presentation
        Try
            presentation.SaveCopyAs(tempFileName)
            Return presentation.Application.Presentations.Open(tempFileName, ReadOnly:=MsoTriState.msoFalse, WithWindow:=MsoTriState.msoTrue)
        Catch ex As Exception
            Throw New Exceptions.ErrorMessageException(Messages.Instance.Common.UnidentifiedError, ex)
        End Try
    End Function

    ''' <summary>
    ''' The suffix, the "{0}" pattern and the 100 limit go to NameFinder. If it throws, a "cannot
    ''' find a name" error is raised instead.
    ''' </summary>
    Protected Shared Function GetAnonymizedPresentationFullname(ByVal documentFullName As String) As String
        Try
            Return NameFinder.FindAvailableFilePath(New FileInfo(documentFullName), MaxNumberOfAnonymizedDocuments,
                                                    AnonymizedFileSuffix, "{0}")
        Catch
        End Try
        Throw New Exceptions.ErrorMessageException(Messages.Instance.Common.IO.CannotFindAnAppropriateName)
    End Function

#End Region
End Class

End Namespace
