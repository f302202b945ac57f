' Copies chosen properties from a reference shape onto target shapes, like a format painter.
' PropertiesToApply holds one on/off flag per ShapeProperty value, all off at first. The caller
' sets the flags and the reference shape, then ApplyToShapeRange processes each target in turn.
' For each shape it first resizes, then aligns horizontally and vertically, then picks up and
' applies the format and copies adjustment handles. Format failures are logged and shown to the
' user, and a group or table reference shape is refused with a message.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.UserDialog
Imports LorviLin.Engine.Tools.Extensions
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ShapeManipulation.SmartPainter
Public Class SmartPainter

    ''' <summary>
    ''' The constructor adds every ShapeProperty value as a key, so indexing by any enum member
    ''' never misses.
    ''' </summary>
    Public ReadOnly PropertiesToApply As Dictionary(Of ShapeProperty, Boolean)
    Private _referenceShape As Microsoft.Office.Interop.PowerPoint.Shape

    Public ReadOnly Property ReferenceShape As Microsoft.Office.Interop.PowerPoint.Shape
        Get
            Return _referenceShape
        End Get
    End Property

    Public Sub New(shape As Shape)
        ' Chains to the parameterless constructor first so that the flag dictionary exists before
        ' the reference is stored.
        Me.New
        SetReferenceShape(shape)
    End Sub

    Public Sub New()
        PropertiesToApply = New Dictionary(Of ShapeProperty, Boolean)
        For Each item As ShapeProperty In [Enum].GetValues(GetType(ShapeProperty))
            PropertiesToApply.Add(item, False)
        Next
    End Sub

    Public Sub ResetReferenceShape()
        _referenceShape = Nothing
    End Sub

    Public Sub SetReferenceShape(shape As Shape)
        _referenceShape = shape
    End Sub

    Public Function HasReferenceShape() As Boolean
        ' When IsValid rejects the stored reference, it is cleared, so this call and later ones
        ' see Nothing.
        If Not ReferenceShape.IsValid() Then
            ResetReferenceShape()
        End If
        Return _referenceShape IsNot Nothing
    End Function

    Friend Sub ApplyToShapeRange(targetShapeRange As ShapeRange)
        ' A Nothing or empty range leaves every shape untouched.
        If PropertiesCanNotBeApplied(targetShapeRange) Then
            Exit Sub
        End If
        targetShapeRange.ToList.ForEach(AddressOf ApplyToShape)
    End Sub

    Private Function PropertiesCanNotBeApplied(targetShapeRange As ShapeRange) As Boolean
        Return targetShapeRange Is Nothing OrElse Not ShapeCountIsCorrect(targetShapeRange)
    End Function

    Private Function ShapeCountIsCorrect(targetShapeRange As ShapeRange) As Boolean
        Return targetShapeRange.Count >= 1
    End Function

    Private Sub ApplyToShape(shape As Shape)
        ApplySizeAndPosition(shape)
        Format(shape)
    End Sub

    Private Sub ApplySizeAndPosition(shape As Shape)
        ' Nothing is done unless at least one of the eight size or position flags is on. Shapes
        ' that refuse a size write are skipped.
        If Not SizeOrPositionChangeRequested() OrElse IsShapeLocked(shape) Then
            Exit Sub
        End If
        ' Resize runs before alignment because the center, middle, right and bottom calculations
        ' use the target's new Width and Height.
        Resize(shape)
        AlignHorizontally(shape)
        AlignVertically(shape)
    End Sub

    Private Function SizeOrPositionChangeRequested() As Boolean
        Dim properties = New ShapeProperty() {ShapeProperty.Left, ShapeProperty.Right, ShapeProperty.Top, ShapeProperty.Bottom, ShapeProperty.Middle, ShapeProperty.Center, ShapeProperty.Width, ShapeProperty.Height}
        Return properties.Any(Function(p) PropertiesToApply.Item(p))
    End Function

    Private Shared Function IsShapeLocked(shape As Shape) As Boolean
        Try
            ' Writing Width to itself changes nothing on an editable shape, so an exception here
            ' is read as "locked".
            shape.Width = shape.Width
            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function

    Private Sub Resize(targetShape As Shape)
        Dim aspectLocked As MsoTriState = targetShape.LockAspectRatio
        ' During resizing, the target's aspect lock follows the LockAspectRatio flag. With the
        ' flag on and only Width requested, a 100 by 50 target given a reference Width of 200
        ' becomes 200 by 100. The original lock is restored in Finally.
        targetShape.LockAspectRatio = PropertiesToApply(ShapeProperty.LockAspectRatio).ToMsoTriState
        Try
            If PropertiesToApply(ShapeProperty.Width) Then   targetShape.Width = _referenceShape.Width
            If PropertiesToApply(ShapeProperty.Height) Then  targetShape.Height = _referenceShape.Height
        Finally
            targetShape.LockAspectRatio = aspectLocked
        End Try
    End Sub

    Private Sub AlignHorizontally(targetShape As Shape)
        ' The checks run as Left, then Center, then Right, so if several flags are on, the last
        ' one wins. For Center: a reference HorizontalCenter of 300 and a target Width of 100 give
        ' Left 250.
        If PropertiesToApply(ShapeProperty.Left) Then   targetShape.Left = _referenceShape.Left
        If PropertiesToApply(ShapeProperty.Center) Then targetShape.Left = _referenceShape.HorizontalCenter - targetShape.Width / 2
        If PropertiesToApply(ShapeProperty.Right) Then  targetShape.Left = _referenceShape.Right - targetShape.Width
    End Sub

    Private Sub AlignVertically(targetShape As Shape)
        ' The same last-wins order applies here. For Bottom: a reference Bottom of 400 and a
        ' target Height of 50 give Top 350.
        If PropertiesToApply(ShapeProperty.Top) Then  targetShape.Top = _referenceShape.Top
        If PropertiesToApply(ShapeProperty.Middle) Then  targetShape.Top = _referenceShape.VerticalMiddle - targetShape.Height / 2
        If PropertiesToApply(ShapeProperty.Bottom) Then  targetShape.Top = _referenceShape.Bottom - targetShape.Height
    End Sub

    Private Sub Format(targetShape As Shape)
        Dim formatIsRequested As Boolean = PropertiesToApply(ShapeProperty.Format)
        Dim targetShapeCompatible As Boolean = IsCompatibleWithAllFormatting(targetShape)
        ' Formatting is skipped when the flag is off, when the target is a group, a table or
        ' generated content, or when the reference is no longer valid.
        If Not formatIsRequested OrElse Not targetShapeCompatible OrElse Not HasReferenceShape() Then
            Exit Sub
        End If

        Dim application As Application = targetShape.Application
        ' A group or table reference is refused with a message before any format is picked up.
        If DisplayErrorOnReferenceShapeGroupOrTable(application) Then
            Exit Sub
        End If

        Try
            PickUpAndApplyFormat(targetShape)
            CopyAdjustments(targetShape)
        Catch ex As Exception
            Log.Error($"{NameOf(SmartPainter)} Could not apply format", ex)
            DisplayError(application, Messages.PowerPoint.ShapeManipulation.SmartPainter.FormatFailed)
        End Try
    End Sub

    Private Function DisplayErrorOnReferenceShapeGroupOrTable(application As Application) As Boolean
        If _referenceShape.IsGroupShape OrElse _referenceShape.Type = MsoShapeType.msoTable Then
            DisplayError(application, Messages.PowerPoint.ShapeManipulation.SmartPainter.FormatGroupAndTableNotSupported)
            Return True
        End If
        Return False
    End Function

    Private Shared Sub DisplayError(application As Application, errorMessage As String)
        ' The current selection is cleared before the message box appears.
        application.ActiveWindow.Selection.Unselect()
        ShowMsgBox(errorMessage, vbExclamation Or vbMsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
    End Sub

    Private Sub PickUpAndApplyFormat(targetShape As Shape)
        ' PickUp loads the reference's formatting into PowerPoint's format buffer, so it must
        ' precede the apply call on the target.
        _referenceShape.PickUp()
        targetShape.SaferApplyFormat()
    End Sub

    Private Sub CopyAdjustments(targetShape As Shape)
        Dim sameShapeType = targetShape.Type = _referenceShape.Type
        Dim shapeIsNotAutoShape = targetShape.Type <> MsoShapeType.msoAutoShape
        Dim sameAutoShape = targetShape.Type = MsoShapeType.msoAutoShape AndAlso targetShape.AutoShapeType = _referenceShape.AutoShapeType

        ' Adjustments are copied only between shapes of the same type, and for AutoShapes only
        ' between the same AutoShapeType.
        If sameShapeType AndAlso (sameAutoShape OrElse shapeIsNotAutoShape) Then
            Dim refAdjCount = _referenceShape.Adjustments.Count
            Dim targetAdjCount = targetShape.Adjustments.Count
            ' Only the shared part is copied, starting at index 1. A reference with 3 adjustments
            ' and a target with 2 copies items 1 and 2.
            Dim count = Math.Min(refAdjCount, targetAdjCount)
            For i = 1 To count
                targetShape.Adjustments.Item(i) = _referenceShape.Adjustments.Item(i)
            Next
        End If
    End Sub

    Friend Shared Function IsCompatibleWithAllFormatting(shape As Shape) As Boolean
        ' Groups, tables and shapes tagged as generated library content count as incompatible with
        ' formatting.
        Return shape.Type <> MsoShapeType.msoGroup AndAlso Not shape.IsTable AndAlso Not IsFromDynamicLibrary(shape)
    End Function

    Private Shared Function IsFromDynamicLibrary(shape As Shape) As Boolean
        ' A non-empty value under this tag marks the shape as library content. A missing Tags
        ' collection yields Nothing, which also counts as not tagged.
        Return Not String.IsNullOrEmpty(shape.Tags()?.Item("LorviLin_Generated_Content_Source_Path"))
    End Function
End Class
End Namespace
