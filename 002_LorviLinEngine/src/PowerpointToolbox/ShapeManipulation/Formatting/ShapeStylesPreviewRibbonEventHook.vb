Imports Microsoft.Office.Core
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.ShapeStyles
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.MouseAndKeyboard
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace PowerpointToolbox.ShapeManipulation.Formatting

Public Class ShapeStylesPreviewRibbonEventHook
    Implements IDisposable

    ''' <summary>
    ''' This matches the native WinEventProc callback signature that SetWinEventHook expects.
    ''' </summary>
    Private Delegate Sub WinEventProc(
    ByVal hWinEventHook As IntPtr,
    ByVal eventType As Integer, ByVal hwnd As IntPtr,
    ByVal idObject As UInteger, ByVal idChild As UInteger,
    ByVal dwEventThread As UInteger, ByVal dwmsEventTime As UInteger)

    Private Property Hook As IntPtr?
    Private ReadOnly Property ShapeStylesButtonName As String

    ''' <summary>
    ''' The delegate is kept in a field so the garbage collector cannot reclaim it while native code
    ''' still holds the callback pointer.
    ''' </summary>
    Private ReadOnly _winEventProcessCallback As WinEventProc = New WinEventProc(AddressOf Callback)

    ''' <summary>
    ''' This is true while a preview has changed shapes and has not yet been undone or confirmed.
    ''' </summary>
    Private _previewStyleIsCurrentlyApplied As Boolean
    ''' <summary>
    ''' This is true after a preview was undone and the storage shapes still have to be deleted when
    ''' the gallery closes.
    ''' </summary>
    Private _unappliedPreview As Boolean
    ''' <summary>
    ''' ApplyStyle sets this, and each callback resets it, so only the event that applied a preview
    ''' skips the exit checks.
    ''' </summary>
    Private _justTriedToApplyPreview As Boolean

    Private ReadOnly _applyStyleFunction As Func(Of Integer, Boolean, Boolean)

    Public Sub New(shapeStylesButtonName As String, applyStyleFunction As Func(Of Integer, Boolean, Boolean))
        Me.ShapeStylesButtonName = shapeStylesButtonName
        _applyStyleFunction = applyStyleFunction
    End Sub

    Public Sub SetWinEventHookIfNeeded()
        ' Each instance holds at most one hook, so later calls keep the first one.
        If Hook.HasValue Then Exit Sub

        ' The hook covers focus events on this thread only. Because it is out of context,
        ' callbacks arrive through this thread's message loop.
        Hook = NativeAPI.SetWinEventHook(
            NativeAPI.EVENT_OBJECT_FOCUS, NativeAPI.EVENT_OBJECT_FOCUS,
            IntPtr.Zero,
            _winEventProcessCallback, 0, CUInt(Hooks.GetCurrentThreadId()),
            NativeAPI.WINEVENT_OUTOFCONTEXT)
    End Sub

    Private Sub Callback(hWinEventHook As IntPtr, eventType As Integer, hwnd As IntPtr, idObject As UInteger, idChild As UInteger, dwEventThread As UInteger, dwmsEventTime As UInteger)
        If Not Config.LocalSettings.UserSettings.Instance.ShapeStylesLivePreview Then Exit Sub
        ' Events coming from any other hook handle are ignored.
        If hWinEventHook <> Hook Then Exit Sub

        Try
            Dim focusedItem = Accessibility.IAccessibleAPI.TryGetAccessibleEventObject(eventType, hwnd, idObject, idChild)
            If focusedItem Is Nothing Then Exit Sub

            Try
                'These focus events also fire when we manually click on the live preview
                'or when we exit the gallery
                'Only the switch from one style to another sends meaningful events (they have a name)
                If focusedItem.HasName() Then Exit Sub

                ' Expected layout: the focused item, inside a hovered-item container, inside the
                ' gallery list whose name must equal ShapeStylesButtonName.
                Dim hoveredItemParent = focusedItem.Parent()
                If hoveredItemParent Is Nothing Then Exit Sub
                Dim galleryItems = hoveredItemParent.Parent()
                If galleryItems Is Nothing Then Exit Sub

                Dim galleryItemsName = galleryItems.Name()

                'the mouse focus is doing something outside the shape styles gallery
                If galleryItemsName <> ShapeStylesButtonName Then Exit Sub

                ' The index counts only the available, visible siblings that come before the first
                ' child whose whole state equals the hovered state. Example: child states
                ' [invisible, normal, hovered] give 1.
                Dim index = FindVisibleChildIndexFromState(hoveredItemParent, focusedItem.State())

                If index IsNot Nothing Then
                    Try
                        ' If the selection cannot be previewed, the event is dropped without
                        ' applying anything. The Finally below still runs.
                        SaveOriginalStyleIfNeeded()
                    Catch ex As SelectionIsUnfitForPreviewException
                        Exit Sub
                    End Try

                    ApplyStyle(index.Value)
                End If
            Finally
                ' This block runs for every event, including the early exits above.
                If Not _justTriedToApplyPreview Then

                    'We try to apply the preview but we just set the focus on the picture of the style, not it's border or the parent
                    'As we just touched some shapes and consider a preview applied, we need to remove it
                    Dim state = focusedItem.State()
                    Dim isPictureFocused = state.HasFlag(Accessibility.AccessibleState.STATE_SYSTEM_FOCUSED)
                    If _previewStyleIsCurrentlyApplied AndAlso isPictureFocused Then
                        'User has the style needs to return to "do nothing mode"
                        Log.Info($"{NameOf(ShapeStylesPreviewRibbonEventHook)}: user mouse left the gallery, calling Unapply Preview")
                        TryUnapplyPreview()
                    ElseIf _previewStyleIsCurrentlyApplied AndAlso Not isPictureFocused Then
                        'User validates the style by clicking it
                        Log.Info($"{NameOf(ShapeStylesPreviewRibbonEventHook)}: user just clicked on the gallery item, validate the current preview and clear the storage shapes")
                        _previewStyleIsCurrentlyApplied = False
                        Global.LorviLin.Engine.Engine.PowerPoint.DeleteShapeStylesStorageShapes()
                    ElseIf _unappliedPreview AndAlso Not isPictureFocused Then
                        'then the user is closing the gallery
                        Log.Info($"{NameOf(ShapeStylesPreviewRibbonEventHook)}: user is closing the gallery")
                        Global.LorviLin.Engine.Engine.PowerPoint.DeleteShapeStylesStorageShapes()
                        _unappliedPreview = False
                    End If
                End If
                _justTriedToApplyPreview = False
            End Try
        Catch ex As Exception
            Log.Error($"{NameOf(ShapeStylesPreviewRibbonEventHook)}: Callback Failed", ex)
        End Try
    End Sub

    Private Shared Function FindVisibleChildIndexFromState(item As IAccessible, hoveredState As Accessibility.AccessibleState) As Integer?
        Dim visibleChildIndex = 0
        Dim allChildren = item.GetChildren(False)
        For i = 0 To allChildren.Count() - 1
            Dim child = allChildren.ElementAtOrDefault(i)

            Dim childState = child.State()

            'Hovered element
            If childState = hoveredState Then Return visibleChildIndex

            'Unavailable from the screen => we don't want to manage it
            If childState.HasFlag(Accessibility.AccessibleState.STATE_SYSTEM_UNAVAILABLE) _
                    OrElse childState.HasFlag(Accessibility.AccessibleState.STATE_SYSTEM_INVISIBLE) _
                    Then Continue For

            visibleChildIndex += 1
        Next

        ' Nothing is returned when no child has the hovered state, and no style is applied.
        Return Nothing
    End Function

    Private Sub SaveOriginalStyleIfNeeded()
        ' This is true only for the first hover of a preview session, while no preview is applied
        ' and none was just undone.
        If Not _previewStyleIsCurrentlyApplied AndAlso Not _unappliedPreview Then
            Log.Info($"{NameOf(ShapeStylesPreviewRibbonEventHook)}: Saving original styles")

            Global.LorviLin.Engine.Engine.PowerPoint.SaveOriginalShapeStylesBeforePreview()
        End If

    End Sub

    Private Sub ApplyStyle(styleIndex As Integer)
        Log.Debug($"{NameOf(ShapeStylesPreviewRibbonEventHook)}: Apply style with index {styleIndex}")
        ' The second argument is True only for the first preview of a session.
        Dim styleWasCorrectlyApplied = _applyStyleFunction.Invoke(styleIndex, Not _previewStyleIsCurrentlyApplied AndAlso Not _unappliedPreview)

        'To memorize if there a preview to unapply when the user exits the gallery
        _previewStyleIsCurrentlyApplied = If(_previewStyleIsCurrentlyApplied = True, True, styleWasCorrectlyApplied)

        'To memorize that a special focus event just happened for the specific case of the arrows 
        '(put section is launched by the focus around the preview presentation)
        _justTriedToApplyPreview = True
        'We just applied a preview so theoretically there is not preview to unapply
        _unappliedPreview = False
    End Sub

    Private Sub TryUnapplyPreview()
        Try
            ' If the undo throws, the flags stay unchanged, so later events still treat the
            ' preview as applied.
            Global.LorviLin.Engine.Engine.PowerPoint.UndoApplyShapeStyle()

            'We unapply the current preview so theoretically there is not preview to unapply
            _previewStyleIsCurrentlyApplied = False
            _unappliedPreview = True
        Catch e As Exception
            Log.Fatal($"{NameOf(ShapeStylesPreviewRibbonEventHook)}: Unapply Preview Failed", e)
        End Try

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        UnsetWinEventHook()
    End Sub

    Private Sub UnsetWinEventHook() ' UnhookWinEvent For WinEventProc
        ' There is nothing to release if the hook was never set.
        If Hook Is Nothing Then Exit Sub
        NativeAPI.UnhookWinEvent(Hook.Value)
    End Sub

End Class

End Namespace
