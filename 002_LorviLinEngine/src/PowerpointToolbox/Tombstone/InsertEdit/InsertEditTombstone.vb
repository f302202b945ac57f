' Turns the current PowerPoint selection into a tombstone record, either adding a new one or
' updating an existing one through the content provider service. When several shapes are selected,
' they are first grouped into one shape. If the dialog is dismissed, or an edit keeps the stored
' shape, that group is ungrouped again. The dialog's view model supplies a metadata dictionary.
' The shared serializer and thumbnail creator turn the shape into stored data. Service exceptions
' are logged and reported as Failure rather than rethrown.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.ContentRepository.Tombstone
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.ContentRepository.Tombstone.TombstoneModel
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.InsertEdit.ViewModels
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.InsertEdit.XAML
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.ThumbnailCreation
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization

Namespace PowerpointToolbox.Tombstone.InsertEdit
    Friend Class InsertEditTombstone

        ''' <summary>
        ''' Width passed to the thumbnail creator. The thumbnail is scaled to a fixed width, so only
        ''' this constant reaches the creation call.
        ''' </summary>
        Public Const ThumbnailWidth As Double = 115
        Public Const ThumbnailHeight As Double = 115

        ''' <summary>
        ''' One instance of each helper is shared by all calls through these Shared fields.
        ''' </summary>
        Public Shared ShapeSerializer As PptShapeSerializer = New PptShapeSerializer
        Public Shared ScreenShotCreator As ThumbnailAndScreenShotCreator = New ThumbnailAndScreenShotCreator()

        ''' <summary>
        ''' Groups the selection if needed, asks the user for metadata, then adds a new record.
        ''' Failure comes from an unusable selection or a service error; Canceled comes from the
        ''' dialog.
        ''' </summary>
        Public Shared Function SaveAsTombstone(shapeRange As ShapeRange) As OperationResult

            ' Returns Nothing when the selection is missing or grouping failed; the user has
            ' already been shown a message in that case.
            Dim shape = TryGetGroupedShapeIfMultipleShapes(shapeRange)
            If shape Is Nothing Then Return OperationResult.Failure

            Dim insertTombstoneWindow As New InsertEditTombstoneWindow()
            Dim deleteResult As Boolean? = insertTombstoneWindow.SaferShowDialogWithOwner()

            ' Anything but a True dialog result abandons the insert, so a temporary group must be
            ' dissolved to give the user back the original shapes.
            If deleteResult <> True Then
                If shapeRange.Count > 1 Then shape.Ungroup()
                Return OperationResult.Canceled
            End If

            Dim viewModel = insertTombstoneWindow.InsertEditVM
            Dim metadata As Dictionary(Of String, Object) = viewModel.GetMetadataDictionnary()

            ' The target database is chosen in the dialog and carried in the metadata under the
            ' "Database" key.
            Dim database As String = CStr(metadata("Database"))
            ' A Nothing id marks the record as new.
            Dim tombstone = CreateInsertOrUpdateTombstoneFromShape(Nothing, database, metadata, shape)
            Try
                TombstoneServiceProvider.Instance.ContentProviderService.AddNewTombstone(tombstone)
                Return OperationResult.Success
            Catch ex As Exception
                Log.Fatal("Inserting tombstone into db failed", ex)
                Return OperationResult.Failure
            End Try

        End Function

        ''' <summary>
        ''' Opens the dialog preloaded with the existing tombstone and the current selection. It
        ''' then updates the stored record, with or without a new shape depending on the user's
        ''' choice.
        ''' </summary>
        Public Shared Function EditTombstone(tombstone As PreviewTombstone, shapeRange As ShapeRange) As OperationResult
            Dim insertTombstoneWindow As New InsertEditTombstoneWindow(tombstone, shapeRange)

            Dim deleteResult = insertTombstoneWindow.SaferShowDialogWithOwner()
            ' The view model owns the shape here, because the dialog builds it from the selection
            ' passed in.
            Dim shape = insertTombstoneWindow.InsertEditVM.Shape

            ' Nullable negation: a False dialog result yields True here.
            Dim canceled As Boolean? = Not deleteResult
            Dim keepShape As Boolean = Not insertTombstoneWindow.InsertEditVM.ReplaceShapeBySelection

            ' The group is only a temporary wrapper. It is dissolved when its content will not be
            ' saved and more than one shape was originally selected, since a single shape was
            ' never grouped.
            If (canceled OrElse keepShape) AndAlso shape IsNot Nothing AndAlso shapeRange.Count > 1 Then
                ' Ensure we ungroup the grouped shape
                shape.Ungroup()
            End If

            If canceled Then
                Return OperationResult.Canceled
            End If

            Dim tombstoneInEdition As InsertOrUpdateTombstone = CreateTombstoneForEdition(tombstone.Id, insertTombstoneWindow, shape)
            Try
                TombstoneServiceProvider.Instance.ContentProviderService.UpdateTombstone(tombstoneInEdition)
                Return OperationResult.Success
            Catch ex As Exception
                Log.Fatal("Updating tombstone in db failed", ex)
                Return OperationResult.Failure
            End Try
        End Function

        ''' <summary>
        ''' Builds the update payload for an existing record, reusing its id and database rather
        ''' than any database picked in the dialog.
        ''' </summary>
        Private Shared Function CreateTombstoneForEdition(tombstoneId As ITombstoneID, insertTombstoneWindow As InsertEditTombstoneWindow, shape As Shape) As InsertOrUpdateTombstone
            Dim viewModel = insertTombstoneWindow.InsertEditVM

            Dim metadata As Dictionary(Of String, Object) = viewModel.GetMetadataDictionnary()

            Dim ToEdit As ITombstoneID = tombstoneId

            If viewModel.ReplaceShapeBySelection Then
                ' The stored id is converted to Long, which the payload expects.
                Return CreateInsertOrUpdateTombstoneFromShape(Convert.ToInt64(ToEdit.Id), ToEdit.Database, metadata, shape)
            Else
                ' Nothing for both shape and thumbnail sends a metadata-only update. This differs
                ' from the NoShape placeholders used when a replacement was requested without a
                ' shape.
                Return New InsertOrUpdateTombstone(Convert.ToInt64(ToEdit.Id), ToEdit.Database, metadata, Nothing, Nothing)
            End If
        End Function

        ''' <summary>
        ''' Gives back the single selected shape directly, or groups two or more shapes into one and
        ''' selects the group so the result stays selected in PowerPoint.
        ''' </summary>
        Friend Shared Function TryGetGroupedShapeIfMultipleShapes(shapeRange As ShapeRange) As Shape
            If shapeRange Is Nothing Then Return Nothing

            If shapeRange.Count = 1 Then Return shapeRange.Item(1)

            Dim shapeGroup As Shape

            Try
                ' If more than one shape is selected in PPT insert the selection as a single tombstone
                shapeGroup = shapeRange.Group()
                shapeGroup.Select()
            Catch ex As Exception
                ' Grouping can fail for some selections; the user is told and the caller receives
                ' Nothing.
                UserDialog.ShowMsgBox(Messages.PowerPoint.Tombstone.InsertInDb.InsertTombstoneGroupFailedMessage,
                                      MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground,
                                      Messages.Instance.Common.TitleActionImpossible)
                Log.Error(Messages.PowerPoint.Tombstone.InsertInDb.InsertTombstoneGroupFailedMessage, ex)
                Return Nothing
            End Try

            Return shapeGroup
        End Function

        ''' <summary>
        ''' Builds an insert or update payload. A missing shape is stored with the toolbox's NoShape
        ''' and NoShapeThumbnail placeholders instead of Nothing.
        ''' </summary>
        Friend Shared Function CreateInsertOrUpdateTombstoneFromShape(id As Long?, databaseName As String, metadata As Dictionary(Of String, Object), shape As Shape) As InsertOrUpdateTombstone
            If shape Is Nothing Then
                Return New InsertOrUpdateTombstone(id, databaseName, metadata, TombstoneToolBox.NoShape,
                                                   TombstoneToolBox.NoShapeThumbnail)
            End If

            ' ThumbnailWidth (115) is narrowed from Double to the Integer width parameter.
            Dim tombstone As New InsertOrUpdateTombstone(id, databaseName, metadata, ShapeSerializer.Serialize(shape),
                                                         CreateThumbnail(shape, ThumbnailWidth))
            Return tombstone
        End Function

        ''' <summary>
        ''' Delegates to the shared creator, which sizes the image to the given width.
        ''' </summary>
        Private Shared Function CreateThumbnail(shape As Shape, width As Integer) As Byte()
            Return ScreenShotCreator.CreateThumbnailWithFixedWidth(shape, width)
        End Function


    End Class
End Namespace
