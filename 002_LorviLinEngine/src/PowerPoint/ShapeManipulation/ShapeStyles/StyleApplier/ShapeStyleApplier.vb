' Applies a stored shape style to the selected PowerPoint shapes. It pastes a hidden copy of the
' style's serialized shape, picks up that copy's format and applies it to the selection. Apply
' first checks the selection, then records the targets and their original styles in the shared
' StorageShapeCache, and gets a storage shape either from that cache or by deserializing one. When
' live preview is on, each later call first restores the original styles, and the storage shape
' stays cached for reuse; otherwise it is deleted at once. Whether the system supports live
' preview is tested once, on the first paste, and the result is kept in SystemState.
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.ShapeStyles
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.ShapeStyles.StyleApplier
Imports LorviLin.Engine.PowerPoint.SelectionWrapping
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization
Imports LorviLin.Engine.Config.LocalSettings
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ShapeManipulation.ShapeStyles.StyleApplier

    ''' <summary>
    ''' Apply shape style (position, dimensions, fill, line, rotation...)
    ''' </summary>
    Friend Class ShapeStyleApplier
        Implements IStyleApplier, IMasterFormatApplier

        ''' <summary>
        ''' Shape types that can receive a style; tables are rejected separately in
        ''' ContainsSupported.
        ''' </summary>
        Private Shared ReadOnly SupportedShapeTypes As MsoShapeType() = {
            MsoShapeType.msoTextBox,
            MsoShapeType.msoPlaceholder,
            MsoShapeType.msoAutoShape,
            MsoShapeType.msoLine
        }
        ''' <summary>
        ''' Persisted user choice; it is set to False automatically when the compatibility test
        ''' fails.
        ''' </summary>
        Private Shared Property UseLivePreview As Boolean
            Set(value As Boolean)
                UserSettings.Instance.ShapeStylesLivePreview = value
            End Set
            Get
                Return UserSettings.Instance.ShapeStylesLivePreview
            End Get
        End Property
        ''' <summary>
        ''' Tri-state: Nothing until the first storage shape has been pasted and tested, then True
        ''' or False, kept in SystemState so the test is not repeated.
        ''' </summary>
        Private Shared Property SystemIsCompatibleWithLivePreview As Boolean?
            Set(value As Boolean?)
                SystemState.Instance.SystemIsCompatibleWithShapeStylesLivePreview = value
            End Set
            Get
                Return SystemState.Instance.SystemIsCompatibleWithShapeStylesLivePreview
            End Get
        End Property

#Region "Ctors"
        Public Sub New()

        End Sub

        Public Sub New(shapeStyle As IShapeStyle)
            _shapeStyle = shapeStyle
        End Sub
#End Region

        ''' <summary>
        ''' Style used by ApplyTo and ApplyPreviewTo; ApplyMasterFormatTo does not read it, so the
        ''' parameterless constructor is enough for that call.
        ''' </summary>
        Private ReadOnly _shapeStyle As IShapeStyle

#Region "Sub Apply"
        ''' <summary>
        ''' Copies the format of the slide master's main text placeholder onto each selected shape,
        ''' one shape at a time. It throws a user-facing message when the master has no such
        ''' placeholder, before anything is picked up.
        ''' </summary>
        Public Sub ApplyMasterFormatTo(selectionRanges As ISelectionRangesWrapper) Implements IMasterFormatApplier.ApplyMasterFormatTo
            Dim selectedShapes As ShapeRange = selectionRanges.ShapeRange
            Dim mainPlaceHolder As Shape = MasterFormat.GetMasterMainPlaceHolderOrNothing(Nothing)
            If mainPlaceHolder Is Nothing Then
                Throw New ErrorMessageException(Messages.PowerPoint.ShapeManipulation.ShapeStyles.NoTextPlaceholderOnSlideMaster)

            End If
            mainPlaceHolder.PickUp()
            selectedShapes.ToList().ForEach(Sub(s) s.SaferApplyFormat())
        End Sub

        ''' <summary>
        ''' Preview and final application run the identical path through Apply.
        ''' </summary>
        Public Sub ApplyPreviewTo(selection As Selection) Implements IStyleApplier.ApplyPreviewTo
            [Apply](selection)
        End Sub

        Public Sub ApplyTo(selection As Selection) Implements IStyleApplier.ApplyTo
            [Apply](selection)
        End Sub


        ''' <summary>
        ''' Does nothing for unsupported selections. The selection is handed to StorageShapeCache
        ''' before OriginalShapeStyles is read from it, and the first selected shape serves as the
        ''' anchor for pasting the storage shape.
        ''' </summary>
        Private Sub [Apply](selection As Selection)
            Dim selectedShapes As ShapeRange = selection.ShapeRange
            If Not ContainsSupported(selectedShapes) Then Return
            StorageShapeCache.TargetShapes = selectedShapes
            Dim originalShapeStyles = StorageShapeCache.OriginalShapeStyles

            Dim targetIsEmptyPlaceholder = selectedShapes.Count = 1 AndAlso selectedShapes(1).IsEmptyPlaceHolder()
            ' DirectCast throws when the range's parent is not a Slide; the storage shape is
            ' pasted onto this slide.
            Dim pptSlide = DirectCast(selectedShapes.Parent(), Slide)
            [Apply](_shapeStyle, selectedShapes, selectedShapes(1), targetIsEmptyPlaceholder, pptSlide, originalShapeStyles, True)
        End Sub

        ''' <summary>
        ''' True when at least one shape has a supported type and is not a table, except that a
        ''' single selected empty placeholder is rejected. Example: a picture plus a text box
        ''' passes, a lone picture fails, and a lone empty title placeholder fails.
        ''' </summary>
        Private Shared Function ContainsSupported(selectedShapes As ShapeRange) As Boolean
            Dim shapes = selectedShapes.ToList()
            If Not shapes.Any(Function(s) SupportedShapeTypes.Contains(s.Type) AndAlso Not s.IsTable()) Then Return False

            If selectedShapes.Count = 1 Then
                Dim selectedShape = selectedShapes(1)
                Return Not selectedShape.IsEmptyPlaceHolder()
            End If
            Return True
        End Function

        ''' <summary>
        ''' Core step, also used by Restore with restoreIfNeeded set to False so that restoring does
        ''' not recurse. Originals are restored only once compatibility has been determined and live
        ''' preview is on. On the very first call the compatibility test runs on the fresh storage
        ''' shape; if it fails, live preview is switched off, the shape is deleted and nothing is
        ''' applied this time.
        ''' </summary>
        Private Shared Sub [Apply](shapeStyle As IShapeStyle, applyTo As Object, firstShape As Shape, targetIsEmptyPlaceholder As Boolean, slide As Slide, originalStyles As IDictionary(Of Shape, ShapeStyle), restoreIfNeeded As Boolean)
            If restoreIfNeeded AndAlso SystemIsCompatibleWithLivePreview IsNot Nothing AndAlso UseLivePreview Then Restore(originalStyles, targetIsEmptyPlaceholder)

            Dim storageShape = GetStorageShape(targetIsEmptyPlaceholder, shapeStyle, firstShape, slide)

            If SystemIsCompatibleWithLivePreview Is Nothing AndAlso Not IsSystemCompatibleWithLivePreview(storageShape) Then
                UseLivePreview = False
                storageShape.Delete()
                Return
            End If

            ' After the check above, SystemIsCompatibleWithLivePreview always has a value, which
            ' ApplyPickedUpStyleTo relies on when it reads .Value.
            storageShape.PickUp()
            DeleteNowOrLater(storageShape, shapeStyle)

            ApplyPickedUpStyleTo(applyTo)
        End Sub

        ''' <summary>
        ''' Puts each recorded shape back to its original style by running the same pick-up path
        ''' with that style, then resets its position and size.
        ''' </summary>
        Private Shared Sub Restore(shapeStyles As IDictionary(Of Shape, ShapeStyle), targetisEmptyPlaceholder As Boolean)
            For Each shapeStyle In shapeStyles
                Dim shape = shapeStyle.Key
                Dim style = shapeStyle.Value
                [Apply](style, shape, shape, targetisEmptyPlaceholder, CType(shape.Parent(), Slide), shapeStyles, False)
                style.ApplyPositionAndDimension(shape)
            Next
        End Sub

        ''' <summary>
        ''' Cached storage shapes are keyed by style, so repeated previews of one style reuse a
        ''' single hidden shape instead of pasting again.
        ''' </summary>
        Private Shared Function GetStorageShape(targetIsEmptyPlaceholder As Boolean, shapeStyle As IShapeStyle, firstShape As Shape, slide As Slide) As Shape
            If StorageShapeCache.Shapes.ContainsKey(shapeStyle) Then Return StorageShapeCache.Shapes(shapeStyle)

            Return DeserializeAndPasteStorageShape(targetIsEmptyPlaceholder, shapeStyle, firstShape, slide)
        End Function

        ''' <summary>
        ''' An empty target placeholder is given a single space for the duration of the paste and is
        ''' emptied again in Finally, even if deserialization throws. The pasted shape is then
        ''' hidden and named after the style.
        ''' </summary>
        Private Shared Function DeserializeAndPasteStorageShape(targetIsEmptyPlaceholder As Boolean, shapeStyle As IShapeStyle, firstShape As Shape, slide As Slide) As Shape
            Dim pastedShape As Shape

            Try
                If targetIsEmptyPlaceholder Then
                    FillText(firstShape)
                End If

                pastedShape = PptShapeSerializer.DeserializeAndPaste(slide, shapeStyle.ShapeData)
            Finally
                If targetIsEmptyPlaceholder Then
                    EmptyText(firstShape)
                End If
            End Try

            pastedShape.Visible = MsoTriState.msoFalse
            pastedShape.SaferSetName("LorviLin style shape: " & shapeStyle.Name, "Unnamed Shape")
            Return pastedShape
        End Function

        Private Shared Sub FillText(placeholder As Shape)
            placeholder.TextFrame.TextRange.Text = " "
        End Sub

        Private Shared Sub EmptyText(placeholder As Shape)
            placeholder.TextFrame.TextRange.Text = ""
        End Sub

        ''' <summary>
        ''' Treats the system as incompatible when pasting left the hidden storage shape as the
        ''' current selection, and stores the outcome so the test runs only once.
        ''' </summary>
        Private Shared Function IsSystemCompatibleWithLivePreview(storageShape As Shape) As Boolean
            Dim activeWindow = Engine.PowerPoint.Application.ActiveWindow
            Dim selection = activeWindow.Selection

            Dim storeShapeIsSelected = selection.Type = PpSelectionType.ppSelectionShapes AndAlso selection.ShapeRange(1) Is storageShape

            SystemIsCompatibleWithLivePreview = Not storeShapeIsSelected
            Return SystemIsCompatibleWithLivePreview.Value
        End Function

        ''' <summary>
        ''' With live preview on, the storage shape is kept in the cache for the next preview of the
        ''' same style; without it, the shape is deleted right after its format was picked up.
        ''' </summary>
        Private Shared Sub DeleteNowOrLater(storageShape As Shape, shapeStyle As IShapeStyle)
            If UseLivePreview Then
                StorageShapeCache.Shapes(shapeStyle) = storageShape
            Else
                storageShape.Delete()
            End If
        End Sub

        ''' <summary>
        ''' applyTo is either a single Shape (from Restore) or a ShapeRange (from Apply). On
        ''' incompatible systems the targets are reselected afterwards, because on those systems
        ''' pasting the storage shape leaves it selected.
        ''' </summary>
        Private Shared Sub ApplyPickedUpStyleTo(applyTo As Object)
            Dim shape = TryCast(applyTo, Shape)

            If shape IsNot Nothing Then
                shape.SaferApplyFormat()
                If Not SystemIsCompatibleWithLivePreview.Value Then shape.Select()
            Else
                Dim shapeRange = CType(applyTo, ShapeRange)
                shapeRange.SaferApplyFormat()
                If Not SystemIsCompatibleWithLivePreview.Value Then shapeRange.Select()
            End If

        End Sub
#End Region

        ''' <summary>
        ''' Runs PowerPoint's built-in Undo command; a failure is only logged, and the storage cache
        ''' is cleared in either case.
        ''' </summary>
        Public Shared Sub Undo()
            Try
                Engine.PowerPoint.Application.CommandBars.ExecuteMso("Undo")
            Catch ex As Exception
                Log.[Error]("ShapeStyleOperator.Undo ExecuteMso Undo failed", ex)
            End Try
            StorageShapeCache.Clear()
        End Sub
    End Class
End Namespace
