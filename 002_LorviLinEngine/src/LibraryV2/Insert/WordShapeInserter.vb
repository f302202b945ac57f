Imports LorviLin.Common.Language
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.Shape
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization
Imports W = Microsoft.Office.Interop.Word

Namespace LibraryV2.Insert
Class WordShapeInserter
    ''' <summary>
    ''' Inserts a shape in Word, resizes it if necessary and groups it if it has text
    ''' </summary>
    ''' <param name="cachedShape"></param>
    ''' <param name="shapeData"></param>
    Public Shared Sub InsertInWord(cachedShape As ICache(Of IStoredShape), shapeData As Byte())

        ' The window is captured now, but window.Selection is read only when the delegate runs.
        Dim window = Engine.Word.Application.ActiveWindow
        WordShapeResizer.PasteAndTryResize(window,
            Sub() DeserializeAndPaste(shapeData, cachedShape.StoredItem.Type, window.Selection))
    End Sub


    ''' <summary>
    ''' Word implementation to paste a WordSerialization in a deserialized form
    ''' </summary>
    ''' <param name="shapeBytes"></param>
    ''' <param name="type"></param>
    ''' <param name="selection">The selection in which to paste</param>
    Private Shared Sub DeserializeAndPaste(shapeBytes As Byte(), type As ShapeSerializer.SupportedTypes,
                                           selection As W.Selection)
        ' Tables are rejected before anything is deserialized.
        If type = ShapeSerializer.SupportedTypes.Table Then
            Throw New Common.Exceptions.ErrorMessageException(Messages.LibraryV2.Insert.TablesCanOnlyBeInsertedInPowerPoint)
        End If

        ShapeSerializer.DeserializeAndPaste(shapeBytes, type,
                                            Function() InsertFreeShapeInSelection(selection))
    End Sub

    ''' <summary> Insert a shape that's a full copy of another shape using the current selection
    ''' as the location of insertion in the range of the selection or insert before it. </summary>
    ''' <param name="selection"> The selection in which to paste</param>
    Private Shared Function InsertFreeShapeInSelection(selection As W.Selection) As Boolean
        Dim selectionWrapper As New WordSelectionWrapper(selection)
        Dim containingRange = selectionWrapper.ContainingRange

        ' Only an exact match with the Word2010 value takes the inline-then-convert path; every
        ' other version pastes with a floating wrap setting.
        If OfficeVersionHelper.GetMajorVersionNumber = Common.Enums.OfficeVersions.v2010 Then
            PasteAsFreeFloatingShapeInWord2010(containingRange)
        Else
            PasteAsFreeFloatingShape(containingRange)
        End If

        ' Always True; failures surface as exceptions instead.
        Return True
    End Function

    ''' <summary>
    ''' Pastes the content of the clipboard with the settings PictureWrapType = wdPictureWrapNone
    ''' If this does not work, pastes in MainTextStory to be sure that it can paste a floating object
    ''' </summary>
    ''' <param name="containingRange">Range to paste shape in</param>
    Private Shared Sub PasteAsFreeFloatingShape(containingRange As W.Range)
        Dim options = containingRange.Application.Options
        ' The user's wrap setting is saved and restored in Finally, even if the paste throws.
        Dim pictureWrapType = options.PictureWrapType

        options.PictureWrapType = W.WdWrapTypeMerged.wdWrapMergeFront
        Try

            ' Outside the main text story (for example headers), the content first goes through
            ' the body.
            If containingRange.StoryType <> W.WdStoryType.wdMainTextStory Then
                PasteInMainTextStoryThenCut(containingRange.Document)
            End If

            containingRange.Paste()
        Finally
            options.PictureWrapType = pictureWrapType
        End Try
    End Sub

    ''' <summary>
    ''' Paste image in main text story of document and cut it : it mainly works better with tables
    ''' </summary>
    ''' <param name="document"></param>
    Private Shared Sub PasteInMainTextStoryThenCut(document As W.Document)
        Dim mainTextStoryRange As W.Range = document.StoryRanges(W.WdStoryType.wdMainTextStory)
        ' Collapsing to the end makes the paste append to the body instead of replacing its
        ' content.
        mainTextStoryRange.Collapse(W.WdCollapseDirection.wdCollapseEnd)
        mainTextStoryRange.Paste()
        ' The pasted content is framed with spaces and the range is widened, so the Cut removes it
        ' from the body and leaves it on the clipboard for the Paste that follows.
        mainTextStoryRange.InsertBefore(" ")
        mainTextStoryRange.InsertAfter(" ")
        mainTextStoryRange.MoveEnd()

        mainTextStoryRange.Cut()
    End Sub

    ''' <summary>
    ''' Pastes the content of the clipboard.
    ''' </summary>
    ''' <param name="containingRange">Range to paste shape in</param>
    Private Shared Sub PasteAsFreeFloatingShapeInWord2010(containingRange As W.Range)
        Dim inlineShapes As W.InlineShapes
        ' Collapsing keeps the paste from replacing the selected text.
        containingRange.Collapse(W.WdCollapseDirection.wdCollapseEnd)
        containingRange.Paste()
        inlineShapes = containingRange.InlineShapes
        ' Only the first inline shape is converted. If the paste produced none, nothing is
        ' changed.
        If inlineShapes.Count > 0 Then

            Dim inlineShape As W.InlineShape = inlineShapes.Item(1)
            inlineShape.ConvertToShape.WrapFormat.Type = W.WdWrapType.wdWrapNone
        End If
    End Sub
End Class
End Namespace
