' Pane state for copying properties from a reference shape onto selected shapes. It tracks which
' of width, height, aspect-ratio lock, one horizontal alignment, one vertical alignment and all
' formatting should be copied. The reference shape lives in SmartPainter; this class reads it for
' display text and size and sets or resets it from selections. Switching an option on re-applies
' at once through ReApply, ApplyToSelection and ApplyToShapeRange, which copies the flags into
' SmartPainter.PropertiesToApply before painting. Change notifications keep the reset button, the
' lock checkbox and the labels in step with that state.
Imports System.Windows.Input
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.SmartPainter.Highlight
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.SmartPainter.Navigation
Imports LorviLin.Engine.PowerPoint.SelectionWrapping
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Wpf
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.ShapeManipulation.SmartPainter

    Public Class SmartPainterPaneViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _application As Application

        Private ReadOnly _smartPainter As SmartPainter

        Private ReadOnly _navigator As IPowerPointNavigator

        Private ReadOnly _shapeHighlighter As IShapeHighlighter

        ''' <summary>
        ''' This reads through to SmartPainter on every access, so the UI sees a new reference only
        ''' after the notifications below are raised.
        ''' </summary>
        Private ReadOnly Property ReferenceShape As Shape
            Get
                Return _smartPainter.ReferenceShape
            End Get
        End Property

        Public ReadOnly Property ShapeDisplayName As String
            Get
                Return GetReferenceShapeDisplayName()
            End Get
        End Property

        ''' <summary>
        ''' Raised after a new reference is set, because these values all derive from it.
        ''' </summary>
        Private Sub NotifyReferenceShapePropertiesChanged()
            NotifyPropertyChanged(NameOf(ReferenceShape))
            NotifyPropertyChanged(NameOf(CanApplyAllFormatting))
            NotifyPropertyChanged(NameOf(ShapeDisplayName))
        End Sub
#Region "Resize"

        Private Const DefaultApplyWidthValue As Boolean = False
        Private _applyWidth As Boolean = DefaultApplyWidthValue
        ''' <summary>
        ''' When the ratio is locked, width and height exclude each other: with height on, setting
        ''' width on leaves only width on. The field is cleared directly, which avoids the other
        ''' setter's re-apply. Only switching on re-applies; switching off leaves already painted
        ''' shapes as they are.
        ''' </summary>
        Public Property ApplyWidth As Boolean
            Get
                Return _applyWidth
            End Get
            Set
                _applyWidth = Value
                If ShouldLockRatio AndAlso ApplyHeight Then _applyHeight = False
                NotifyResizePropertiesChanged()
                If ApplyWidth Then
                    ReApply()
                End If
            End Set
        End Property

        Private Const DefaultApplyHeightValue As Boolean = False
        Private _applyHeight As Boolean = DefaultApplyHeightValue
        ''' <summary>
        ''' Mirrors ApplyWidth: with the ratio locked, switching height on clears width.
        ''' </summary>
        Public Property ApplyHeight As Boolean
            Get
                Return _applyHeight
            End Get
            Set
                _applyHeight = Value
                If ShouldLockRatio AndAlso ApplyWidth Then _applyWidth = False
                NotifyResizePropertiesChanged()
                If ApplyHeight Then
                    ReApply()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The lock checkbox state and the reset state both depend on the two size flags, so they
        ''' are raised together.
        ''' </summary>
        Private Sub NotifyResizePropertiesChanged()
            NotifyPropertiesChanged(NameOf(ApplyHeight), NameOf(ApplyWidth), NameOf(IsLockRatioCheckBoxEnabled), NameOf(IsResetEnabled))
        End Sub

        Private Const DefaultShouldLockRatioValue As Boolean = False
        Private _shouldLockRatio As Boolean = DefaultShouldLockRatioValue
        ''' <summary>
        ''' Changing the lock neither re-applies nor clears an already enabled width or height.
        ''' </summary>
        Public Property ShouldLockRatio As Boolean
            Get
                Return _shouldLockRatio
            End Get
            Set
                _shouldLockRatio = Value
                NotifyPropertiesChanged(NameOf(ShouldLockRatio), NameOf(IsResetEnabled))
            End Set
        End Property

        ''' <summary>
        ''' The checkbox is disabled only when both width and height are applied; for example, width
        ''' on and height off leaves it enabled.
        ''' </summary>
        Public ReadOnly Property IsLockRatioCheckBoxEnabled As Boolean
            Get
                Return Not ApplyHeight OrElse Not ApplyWidth
            End Get
        End Property

        Public ReadOnly Property ShapeHeight As Integer
            Get
                ' CInt rounds to the nearest integer, with halves going to the even value, so
                ' 100.6 shows as 101 and 100.5 as 100; with no reference the value is 0.
                Return If(ReferenceShape Is Nothing, 0, CInt(ReferenceShape.Height))
            End Get
        End Property

        Public ReadOnly Property ShapeWidth As Integer
            Get
                Return If(ReferenceShape Is Nothing, 0, CInt(ReferenceShape.Width))
            End Get
        End Property

        ''' <summary>
        ''' The host calls this on each selection change, since the reference may have been resized
        ''' in the meantime.
        ''' </summary>
        Friend Sub NotifySizePropertiesChanged()
            NotifyPropertiesChanged(NameOf(ShapeHeight), NameOf(ShapeWidth))
        End Sub

#End Region

#Region "Position"

        Private Const DefaultHorizontalAlignmentValue As HorizontalAlignment = HorizontalAlignment.None
        Private _horizontalAlignment As HorizontalAlignment = DefaultHorizontalAlignmentValue
        Public Property HorizontalAlignment As HorizontalAlignment
            Get
                Return _horizontalAlignment
            End Get
            Set
                ' Choosing the current value again toggles it off: Left while Left gives None,
                ' while Center while Left gives Center. Only a non-None result re-applies.
                If _horizontalAlignment <> Value Then
                    _horizontalAlignment = Value
                Else
                    _horizontalAlignment = HorizontalAlignment.None
                End If

                NotifyPropertiesChanged(NameOf(HorizontalAlignment), NameOf(IsResetEnabled))
                If _horizontalAlignment <> HorizontalAlignment.None Then ReApply()
            End Set
        End Property


        Private Const DefaultVerticalAlignmentValue As VerticalAlignment = VerticalAlignment.None
        Private _verticalAlignment As VerticalAlignment = DefaultVerticalAlignmentValue
        Public Property VerticalAlignment As VerticalAlignment
            Get
                Return _verticalAlignment
            End Get
            Set
                ' Same toggle rule as the horizontal alignment: repeating the current value resets
                ' it to None.
                If _verticalAlignment <> Value Then
                    _verticalAlignment = Value
                Else
                    _verticalAlignment = VerticalAlignment.None
                End If
                NotifyPropertiesChanged(NameOf(VerticalAlignment), NameOf(IsResetEnabled))
                If _verticalAlignment <> VerticalAlignment.None Then ReApply()
            End Set
        End Property

#End Region

#Region "Format"

        Private Const DefaultApplyAllFormattingValue As Boolean = False
        Private _applyAllFormatting As Boolean = DefaultApplyAllFormattingValue
        Public Property ApplyAllFormatting As Boolean
            Get
                ' The stored choice counts only while the reference supports all formatting. A
                ' True choice reads as False when no reference is compatible, and it returns once
                ' a compatible one is set.
                Return _applyAllFormatting AndAlso CanApplyAllFormatting
            End Get
            Set
                ' The comparison uses the stored field, not the getter: with True stored and an
                ' incompatible reference, setting True again returns early without re-applying.
                If Value = _applyAllFormatting Then Return

                _applyAllFormatting = Value
                If _applyAllFormatting Then
                    ReApply()
                End If
                NotifyPropertiesChanged(NameOf(ApplyAllFormatting), NameOf(IsResetEnabled))
            End Set
        End Property

        Public ReadOnly Property CanApplyAllFormatting As Boolean
            Get
                ' False without a reference; otherwise SmartPainter decides compatibility for that
                ' shape.
                Return HasReferenceShape AndAlso SmartPainter.IsCompatibleWithAllFormatting(ReferenceShape)
            End Get
        End Property
#End Region

#Region "CtrX"

        Public Property HighlightReferenceShapeCommand As ICommand

        Public Property StopHighlightingCommand As ICommand
        Public Property GoToReferenceShapeCommand As ICommand

#End Region

        ''' <summary>
        ''' The commands wrap instance methods that read the fields only when executed, so creating
        ''' them before the fields are assigned is harmless.
        ''' </summary>
        Public Sub New(application As Application, smartPainter As SmartPainter, navigator As IPowerPointNavigator, shapeHighlighter As IShapeHighlighter)
            HighlightReferenceShapeCommand = New ActionCommand(AddressOf HighlightReferenceShape, True, "SmartPainter Highlight ReferenceShape")
            StopHighlightingCommand = New ActionCommand(AddressOf StopHighlighting, True, "SmartPainter Stop Highlighting ReferenceShape ")
            GoToReferenceShapeCommand = New ActionCommand(AddressOf TryGoToReference, True, "SmartPainter Go to ReferenceShape")
            ResetPropertiesCommand = New ActionCommand(AddressOf ResetProperties, True, "Reset Properties")
            ChangeReferenceShapeCommand = New ActionCommand(Sub()
                                                                ResetReferenceAndUpdateWindow()

                                                                StatsTracker.TrackSingleAction(LorviLinActions.PPTSmartPainterChangeRefShape)
                                                            End Sub, True, "Change Reference Shape")

            _application = application
            _smartPainter = smartPainter
            _navigator = navigator
            _shapeHighlighter = shapeHighlighter
        End Sub

        Private Sub HighlightReferenceShape()
            ' A reference that fails IsValid is dropped, and the selection is cleared instead of
            ' being highlighted.
            If Not ReferenceShape.IsValid Then
                ResetReferenceAndUpdateWindow()
            Else
                _shapeHighlighter.StartHighlighting(ReferenceShape)
            End If
        End Sub

        Private Sub StopHighlighting()
            _shapeHighlighter.StopHighlighting()
        End Sub

        Private Sub TryGoToReference()
            ' Failures are logged rather than rethrown, so the command cannot break the UI; the
            ' statistic is tracked only when navigating and selecting succeed.
            Try
                _shapeHighlighter.StopHighlighting()
                _navigator.BringToView(ReferenceShape)
                ReferenceShape.Select()

                StatsTracker.TrackSingleAction(LorviLinActions.PPTSmartPainterGoToRefShape)
            Catch ex As Exception
                Log.Error("Error going to the reference shape of the SmartPainter", ex)
            End Try
        End Sub

#Region "Reset"

        Public Property ResetPropertiesCommand As ICommand

        Private Sub ResetProperties()
            SetAllPropertiesToDefaultValues()
            StatsTracker.TrackSingleAction(LorviLinActions.PPTSmartPainterReset)
        End Sub

        Public ReadOnly Property IsResetEnabled As Boolean
            Get
                Return Not AllPropertiesSetToDefaultValues
            End Get
        End Property

        ''' <summary>
        ''' Going through the public setters raises every notification. The lock is cleared first,
        ''' so the width and height setters never clear each other. All defaults are off or None, so
        ''' none of these setters re-applies.
        ''' </summary>
        Private Sub SetAllPropertiesToDefaultValues()
            ShouldLockRatio = DefaultShouldLockRatioValue
            ApplyHeight = DefaultApplyHeightValue
            ApplyWidth = DefaultApplyWidthValue

            HorizontalAlignment = DefaultHorizontalAlignmentValue
            VerticalAlignment = DefaultVerticalAlignmentValue

            ApplyAllFormatting = DefaultApplyAllFormattingValue
        End Sub

        ''' <summary>
        ''' Unlike the next property, this one includes the ratio lock: the lock alone enables
        ''' reset.
        ''' </summary>
        Private ReadOnly Property AllPropertiesSetToDefaultValues As Boolean
            Get
                Return Not ShouldLockRatio AndAlso
                    Not ApplyHeight AndAlso Not ApplyWidth AndAlso
                    VerticalAlignment = DefaultVerticalAlignmentValue AndAlso
                    HorizontalAlignment = DefaultHorizontalAlignmentValue AndAlso
                    Not ApplyAllFormatting
            End Get
        End Property

        ''' <summary>
        ''' The lock alone changes nothing on a shape, so it does not count when deciding whether an
        ''' apply is worth tracking.
        ''' </summary>
        Private ReadOnly Property NoPropertiesHaveAnImpactWhenAppliedOnShape As Boolean
            Get
                Return Not ApplyHeight AndAlso Not ApplyWidth AndAlso
                    VerticalAlignment = DefaultVerticalAlignmentValue AndAlso
                    HorizontalAlignment = DefaultHorizontalAlignmentValue AndAlso
                    Not ApplyAllFormatting
            End Get
        End Property

#End Region

#Region "Reference Shape "

        ''' <summary>
        ''' Produces the localized shape label and name, prefixed with the location when one is
        ''' known, for example "Slide 3, Shape Rectangle 2". The result is empty when there is no
        ''' reference.
        ''' </summary>
        Private Function GetReferenceShapeDisplayName() As String
            If ReferenceShape Is Nothing Then Return ""

            Dim referenceShapeName As String =
                    $"{Messages.PowerPoint.ShapeManipulation.SmartPainter.Shape} {ReferenceShape.Name}"

            Dim locationDisplayNameForInfo As String = GetShapeRangeLocationForDisplay()

            If locationDisplayNameForInfo Is Nothing Then Return referenceShapeName
            Return $"{locationDisplayNameForInfo}, {referenceShapeName}"
        End Function

        ''' <summary>
        ''' The parent is tested as a slide, then a custom layout, then a master. Any other parent
        ''' gives Nothing, so only the shape label is shown.
        ''' </summary>
        Private Function GetShapeRangeLocationForDisplay() As String
            Dim locationDisplay As Object = ReferenceShape.Parent

            Dim slide As Slide = TryCast(locationDisplay, Slide)
            If slide IsNot Nothing Then
                Return $"{Messages.PowerPoint.ShapeManipulation.SmartPainter.Slide} {slide.SlideNumber}"
            End If

            Dim layout As CustomLayout = TryCast(locationDisplay, CustomLayout)
            If layout IsNot Nothing Then
                Return $"{Messages.PowerPoint.ShapeManipulation.SmartPainter.Layout} {layout.Name}"
            End If

            Dim master As Master = TryCast(locationDisplay, Master)
            If master Is Nothing Then Return Nothing
            Return GetMasterDisplayName(master)
        End Function

        ''' <summary>
        ''' For a shape on a master, the label follows the active pane's view: notes master, handout
        ''' master and notes page views get fixed labels, and any other view shows the master's
        ''' name.
        ''' </summary>
        Private Function GetMasterDisplayName(master As Master) As String
            Select Case _application.ActiveWindow.ActivePane.ViewType
                Case PpViewType.ppViewNotesMaster
                    Return Messages.PowerPoint.ShapeManipulation.SmartPainter.NotesMaster
                Case PpViewType.ppViewHandoutMaster
                    Return Messages.PowerPoint.ShapeManipulation.SmartPainter.HandoutMaster
                Case PpViewType.ppViewNotesPage
                    Return Messages.PowerPoint.ShapeManipulation.SmartPainter.NotesPage
                Case Else
                    Return $"{Messages.PowerPoint.ShapeManipulation.SmartPainter.Master} {master.Name}"
            End Select
        End Function

#End Region

        Public Sub ApplyToShapeRange(shapeRange As ShapeRange)
            ' SmartPainter reads PropertiesToApply while painting, so the flags must be refreshed
            ' first.
            SetSmartPainterAppliedProperties()
            _smartPainter.ApplyToShapeRange(shapeRange)
        End Sub

        Private Sub SetSmartPainterAppliedProperties()
            SetAppliedSizeProperties()
            SetAppliedPositionProperties()
            SetAppliedFormatProperties()
        End Sub

        Private Sub SetAppliedSizeProperties()
            _smartPainter.PropertiesToApply(ShapeProperty.Height) = ApplyHeight
            _smartPainter.PropertiesToApply(ShapeProperty.Width) = ApplyWidth
            _smartPainter.PropertiesToApply(ShapeProperty.LockAspectRatio) = ShouldLockRatio
        End Sub

        Private Sub SetAppliedPositionProperties()
            ' At most one flag per axis is True; None sets all three to False, so position is left
            ' unchanged.
            _smartPainter.PropertiesToApply(ShapeProperty.Top) = VerticalAlignment.Equals(VerticalAlignment.Top)
            _smartPainter.PropertiesToApply(ShapeProperty.Middle) = VerticalAlignment.Equals(VerticalAlignment.Middle)
            _smartPainter.PropertiesToApply(ShapeProperty.Bottom) = VerticalAlignment.Equals(VerticalAlignment.Bottom)

            _smartPainter.PropertiesToApply(ShapeProperty.Left) = HorizontalAlignment.Equals(HorizontalAlignment.Left)
            _smartPainter.PropertiesToApply(ShapeProperty.Center) = HorizontalAlignment.Equals(HorizontalAlignment.Center)
            _smartPainter.PropertiesToApply(ShapeProperty.Right) = HorizontalAlignment.Equals(HorizontalAlignment.Right)
        End Sub

        Private Sub SetAppliedFormatProperties()
            _smartPainter.PropertiesToApply(ShapeProperty.Format) = ApplyAllFormatting
        End Sub

        Private Sub ReApply()
            ' Works on the application's current selection; nothing happens when there is no
            ' selection or no reference.
            Dim application As Application = Engine.PowerPoint.Application
            Dim selection As Selection = application.TryGetSelection()
            ApplyToSelection(selection)
        End Sub

        Friend Sub ApplyToSelection(selection As Selection)
            ' This does nothing without a reference or when the selection yields no shape range.
            ' Statistics are recorded before painting.
            If Not HasReferenceShape Then Return

            Dim shapesFromSelection = GetShapesFromSelection(selection)
            If shapesFromSelection Is Nothing Then Return

            FireStatistics(shapesFromSelection)

            ApplyToShapeRange(shapesFromSelection)
        End Sub

        Private Sub FireStatistics(shapesFromSelection As ShapeRange)
            ' Tracking is skipped when no enabled option affects a shape. One shape counts as a
            ' single apply, and any other count as a multi apply.
            If NoPropertiesHaveAnImpactWhenAppliedOnShape Then Return
            If ReferenceShape Is Nothing Then Return

            If shapesFromSelection.Count = 1 Then
                StatsTracker.TrackSingleAction(LorviLinActions.PPTSmartPainterSingleApply)
            Else
                StatsTracker.TrackSingleAction(LorviLinActions.PPTSmartPainterMultiApply)
            End If
        End Sub

        Private Shared Function GetShapesFromSelection(Optional selection As Selection = Nothing) As ShapeRange
            ' A missing selection gives Nothing, which callers treat as nothing to paint.
            If selection Is Nothing Then Return Nothing

            Dim wrapper As New SelectionRangesWrapper(selection)
            Dim shapeRange As ShapeRange = wrapper.ShapeRange
            Return shapeRange
        End Function

        Public ReadOnly Property HasReferenceShape As Boolean
            Get
                Return _smartPainter.HasReferenceShape()
            End Get
        End Property

#Region "Change Reference"

        Public Property ChangeReferenceShapeCommand As ICommand

        ''' <summary>
        ''' Clearing the selection means the host's SelectionChanged finds no reference and adopts
        ''' the user's next selection as the new one.
        ''' </summary>
        Private Sub ResetReferenceAndUpdateWindow()
            _smartPainter.ResetReferenceShape()
            ClearShapeSelection()
            NotifyPropertyChanged(NameOf(HasReferenceShape))
        End Sub

        Private Sub ClearShapeSelection()
            Dim selection = _application.TryGetSelection()

            ' Only shape and text selections are unselected; other selection types are left alone.
            If selection.Type = PpSelectionType.ppSelectionShapes OrElse
                selection.Type = PpSelectionType.ppSelectionText Then _application.ActiveWindow.Selection.Unselect()
        End Sub

        ''' <summary>
        ''' A reference is taken only from a shape or text selection holding exactly one shape. For
        ''' example, with two shapes selected it returns and keeps the old reference. The Finally
        ''' block raises the notifications on every path, including early returns and exceptions,
        ''' which still propagate. ApplyAllFormatting is raised there because its getter depends on
        ''' the reference's compatibility.
        ''' </summary>
        Public Sub TrySetReferenceShape(selection As Selection)
            Try
                If selection Is Nothing Then Return

                If selection.Type <> PpSelectionType.ppSelectionShapes AndAlso
                selection.Type <> PpSelectionType.ppSelectionText Then Return

                If selection.ShapeRange.Count <> 1 Then Return

                Dim selectedShape As Shape = selection.ShapeRange.Item(1)
                _smartPainter.SetReferenceShape(selectedShape)

                NotifyReferenceShapePropertiesChanged()
                NotifyResizePropertiesChanged()
                NotifySizePropertiesChanged()
            Finally
                NotifyPropertyChanged(NameOf(HasReferenceShape))
                NotifyPropertyChanged(NameOf(ApplyAllFormatting))
            End Try
        End Sub

#End Region

    End Class

End Namespace
