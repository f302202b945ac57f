' Holds a shape's serialized bytes together with its position, plus either a named thumbnail style
' or the size captured from a source shape, depending on the constructor used. ApplyTo copies the
' stored geometry onto another shape, while InsertStyleExample pastes the serialized shape back
' onto a slide.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Business.Interfaces
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization

Namespace PowerpointToolbox.ShapeManipulation.Formatting

    Public Class ShapeStyle
        Implements IShapeStyle


        Public Const ThumbnailWidth = 160
        Public Const ThumbnailHeight = 100

        Public Property Name As String Implements IShapeStyle.Name
        Public ReadOnly Property FullName As String Implements IShapeStyle.FullName

        Public ReadOnly Property IsTeamStyle As Boolean Implements IShapeStyle.IsTeamStyle

        Public Property IsPreviewAllowed As Boolean

        Public ReadOnly Property Thumbnail As Byte() Implements IShapeStyle.Thumbnail
        Public ReadOnly Property ThumbnailImage As System.Drawing.Image Implements IShapeStyle.ThumbnailImage

        Public ReadOnly Property ShapeData As Byte() Implements IShapeStyle.ShapeData

        Private ReadOnly Property Height As Single
        Private ReadOnly Property Width As Single
        Public ReadOnly Property Top As Single Implements IShapeStyle.Top
        Public ReadOnly Property Left As Single Implements IShapeStyle.Left


        ''' <summary>
        ''' Builds a named style. FullName is copied from Name once, so later changes to Name do not
        ''' update it.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal shapeData As Byte(), ByVal thumbnail As Byte(), isTeamStyle As Boolean, ByVal top As Single, ByVal left As Single)
            Me.Name = name
            _IsTeamStyle = isTeamStyle
            _FullName = Me.Name
            _Thumbnail = thumbnail
            _ThumbnailImage = thumbnail.ToBitmapImage()
            IsPreviewAllowed = True
            _ShapeData = shapeData
            _Top = top
            _Left = left
        End Sub

        ''' <summary>
        ''' Captures the size and position of an existing shape. Name, thumbnail and team flag are
        ''' left unset, and IsPreviewAllowed stays False.
        ''' </summary>
        Public Sub New(ByVal shapeData As Byte(), shape As MsPowerPoint.Shape)
            _ShapeData = shapeData
            _Width = shape.Width
            _Height = shape.Height
            _Top = shape.Top
            _Left = shape.Left
        End Sub

        Public Sub ApplyTo(ByVal shape As MsPowerPoint.Shape) Implements IShapeStyle.ApplyTo
            ApplyPositionAndDimension(shape)
        End Sub

        ''' <summary>
        ''' Each property is written only when it differs by more than 0.1 points. For example, a
        ''' stored Height of 50 leaves a shape at 50.05 untouched.
        ''' </summary>
        Public Sub ApplyPositionAndDimension(ByVal shape As MsPowerPoint.Shape)
            If Math.Abs(shape.Height - Height) > 0.1 Then shape.Height = Height
            If Math.Abs(shape.Width - Width) > 0.1 Then shape.Width = Width
            If Math.Abs(shape.Top - Top) > 0.1 Then shape.Top = Top
            If Math.Abs(shape.Left - Left) > 0.1 Then shape.Left = Left
        End Sub

        Public Function InsertStyleExample(ByVal slide As MsPowerPoint.Slide) As MsPowerPoint.Shape Implements IShapeStyle.InsertStyleExample
            ' Hands the stored bytes to PptShapeSerializer to recreate the shape on the given
            ' slide, and returns the shape it produces.
            Return PptShapeSerializer.DeserializeAndPaste(slide, ShapeData)
        End Function

    End Class

End Namespace
