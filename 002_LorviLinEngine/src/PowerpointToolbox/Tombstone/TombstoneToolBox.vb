' Tombstone helpers for PowerPoint: default placeholder images, confirmed deletion, insertion of
' serialized shapes into a slide, and filter loading with user-facing errors. Insertion runs in a
' fixed order: any shape or text selection in the active window is cleared first, and one target
' area is computed. Each serialized shape is then pasted, named and placed with a growing offset.
' Filter loading hands the fetched filters to a caller-supplied callback and converts failures
' into ErrorMessageException with a localized message.
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Common.Logging

Namespace PowerpointToolbox.Tombstone
Friend Class TombstoneToolBox
    ''' <summary>
    ''' Step, in points, applied to both Left and Top per index; index 2 lands 10 right and 10 below
    ''' the area's corner.
    ''' </summary>
    Private Const TombstoneOffset As Integer = 5
    ''' <summary>
    ''' Backing cache for NoShapeThumbnail, filled on first read.
    ''' </summary>
    Private Shared _defaultThumbnail As Byte()

    ''' <summary>
    ''' Read from resources once, when the property is initialised.
    ''' </summary>
    Public Shared ReadOnly Property NoShape As Byte() = My.Resources.NoShape

    Public Shared ReadOnly Property NoShapeThumbnail As Byte()
        Get
            If _defaultThumbnail Is Nothing Then
                Using ms As New IO.MemoryStream
                    ' Encodes the preview image as BMP bytes; later reads return the cached array.
                    My.Resources.NoShapePreview.Save(ms, Drawing.Imaging.ImageFormat.Bmp)
                    _defaultThumbnail = ms.ToArray()
                End Using
            End If
            Return _defaultThumbnail
        End Get
    End Property

    ''' <summary>
    ''' Returns Canceled unless the user presses OK. A failed delete is logged and returned as
    ''' Failure instead of propagating.
    ''' </summary>
    Friend Shared Function TryDeleteTombstone(tombstoneID As ContentRepository.Tombstone.ITombstoneID) As OperationResult
        Dim result = UserDialog.ShowMsgBox(Messages.PowerPoint.Tombstone.Delete.ConfirmTombstoneSuppression,
                                           MsgBoxStyle.OkCancel Or MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Question Or MsgBoxStyle.Critical,
                                           Messages.PowerPoint.Tombstone.Delete.DeleteTombstone)
        If result = MsgBoxResult.Ok Then
            Try
                TombstoneServiceProvider.Instance.ContentProviderService.DeleteTombstone(tombstoneID)
                Return OperationResult.Success
            Catch ex As Exception
                Log.Fatal("Deleting tombstone in db failed", ex)
                Return OperationResult.Failure
            End Try
        End If
        Return OperationResult.Canceled
    End Function


    ''' <summary>
    ''' The list of inserted shapes returned by InsertAndPositionShapesInOrder is discarded here.
    ''' </summary>
    Public Shared Sub InsertSelectedTombstonesInSlide(shapesData As List(Of Byte()), slide As Microsoft.Office.Interop.PowerPoint.Slide)
        UnselectSelectionIfNeeded()
        InsertAndPositionShapesInOrder(shapesData, slide)
    End Sub

    Private Shared Sub UnselectSelectionIfNeeded()
        'Unselect selection to prevent copy to switch to other mode ( any object part, cell, name of the slide ...)
        Dim pptApp = Engine.PowerPoint.Application
        ' With no active window there is no selection to clear, so the step is skipped.
        Dim window = pptApp.TryGetActiveWindow()
        If window IsNot Nothing Then
            UnselectIfNeeded(window)
        End If
    End Sub

    ''' <summary>
    ''' Clears only shape or text selections and leaves other selection types untouched. Any failure
    ''' is logged at Info level and swallowed, so insertion still goes ahead.
    ''' </summary>
    Public Shared Sub UnselectIfNeeded(window As Microsoft.Office.Interop.PowerPoint.DocumentWindow)
        Try
            Dim selection As Microsoft.Office.Interop.PowerPoint.Selection = window.Selection
            If selection.Type = Microsoft.Office.Interop.PowerPoint.PpSelectionType.ppSelectionShapes OrElse selection.Type = Microsoft.Office.Interop.PowerPoint.PpSelectionType.ppSelectionText Then
                selection.Unselect()
            End If
        Catch ex As Exception
            Log.Info("Unselect selection fail", ex)
            'No problem, do nothing
        End Try
    End Sub

    ''' <summary>
    ''' The second argument of SaferSetName is a one-based label, so index 0 gives "Tombstone 1" at
    ''' the area's top-left corner, and index 3 gives "Tombstone 4" offset by 15 points.
    ''' </summary>
    Public Shared Sub UpdateShapePositionAndName(shape As Microsoft.Office.Interop.PowerPoint.Shape, index As Integer, targetArea As Container, Optional name As String = Nothing)
        shape.SaferSetName(name, "Tombstone " & (index + 1))
        shape.Left = targetArea.Left + index * TombstoneOffset
        shape.Top = targetArea.Top + index * TombstoneOffset
    End Sub

    Private Shared Function InsertAndPositionShapesInOrder(shapesData As List(Of Byte()), slide As Microsoft.Office.Interop.PowerPoint.Slide) As List(Of Microsoft.Office.Interop.PowerPoint.Shape)
        Dim tombstoneList = New List(Of Microsoft.Office.Interop.PowerPoint.Shape)
        ' Computed once, so every pasted shape cascades from the same corner.
        Dim targetArea As Container = Container.GetLargestContainerAmongShapesOrWorkingArea(slide, Nothing)
        For i As Integer = 0 To shapesData.Count - 1
            ' Shapes are pasted in list order, and the index i drives both the offset and the
            ' fallback name.
            Dim shape As Microsoft.Office.Interop.PowerPoint.Shape = LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization.PptShapeSerializer.DeserializeAndPaste(slide, shapesData(i))
            UpdateShapePositionAndName(shape, i, targetArea, Nothing)
            tombstoneList.Add(shape)
        Next
        Return tombstoneList
    End Function

    ''' <summary>
    ''' Loads the ordered filters, passes them to callback and returns its result. Because the
    ''' callback runs inside the Try, its exceptions are mapped by the same rules.
    ''' </summary>
    Public Shared Async Function GetOrderedFiltersAndContinueWithAsync(Of T)(callback As Func(Of List(Of ContentRepository.FilteringModel.IFilter), T), Optional activeFilters As List(Of ContentRepository.FilteringModel.IFilter) = Nothing, Optional databaseName As String = Nothing) As Task(Of T)
        Try
            Dim filters = Await TombstoneServiceProvider.Instance.ContentProviderService.GetOrderedFiltersOnSubServiceAsync(activeFilters, databaseName)
            Return callback(filters)
        Catch ex As LorviLin.Common.Exceptions.ErrorMessageException
            ' ErrorMessageException already carries a user message, so it is rethrown unchanged
            ' before the general Catch can wrap it.
            Throw
        Catch exAuth As LorviLin.Common.Authentication.SilentAuthenticationException
            Log.Error("Could not retrieve tombstone filters, authentication failed", exAuth)
            Throw New LorviLin.Common.Exceptions.ErrorMessageException(Messages.PowerPoint.Tombstone.UserFriendlyExceptions.AuthenticationFailed)
        Catch exAuth As LorviLin.Common.Authentication.AuthenticationException
            Log.Error("Could not retrieve tombstone filters, authentication failed", exAuth)
            Throw New LorviLin.Common.Exceptions.ErrorMessageException(Messages.PowerPoint.Tombstone.UserFriendlyExceptions.AuthenticationFailed)
        Catch ex As Exception
            Log.Error("Could not retrieve tombstone filters", ex)
            ' Anything not matched above is reported as a database load failure.
            Throw New LorviLin.Common.Exceptions.ErrorMessageException(Messages.PowerPoint.Tombstone.UserFriendlyExceptions.DatabaseLoadFailed)
        End Try
    End Function

End Class
End Namespace
