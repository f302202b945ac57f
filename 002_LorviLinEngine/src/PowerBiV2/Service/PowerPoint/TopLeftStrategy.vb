' Places a picture 15 points from the slide's top-left corner plus the cascade offset. If the
' picture is wider or taller than 90% of the slide, it is shrunk to fit while keeping its
' proportions.
Imports System.Drawing
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeShape
Imports PageSetup = Microsoft.Office.Interop.PowerPoint.PageSetup

Namespace PowerBiV2.Service.PowerPoint
    Public Class TopLeftStrategy
        Implements IPositionStrategy

        Const TopLeftMargin As Integer = 15
        Const MarginPercent As Double = 0.05
        ReadOnly _pageSetup As PageSetup
        Private ReadOnly _offset As Integer

        Public Sub New(pageSetup As PageSetup, offset As Integer)
            _pageSetup = pageSetup
            _offset = offset
        End Sub

        Public Sub Apply(shape As IShape) Implements IPositionStrategy.Apply
            shape.ShapeFormat.Left = TopLeftMargin + _offset
            shape.ShapeFormat.Top = TopLeftMargin + _offset

            Resize(shape)
        End Sub

        Private Sub Resize(shape As IShape)
            Dim maxSize As SizeF = GetMaxSize(_pageSetup)

            Dim pictureSize As New SizeF(shape.ShapeFormat.Width, shape.ShapeFormat.Height)
            If Not IsPictureOverflowing(pictureSize, maxSize) Then
                Return
            End If

            ' The lock must be set before resizing, so that changing one side scales the other.
            shape.ShapeFormat.LockAspectRatio = True
            ' The side that overflows more is set to its maximum. For example, a 960 by 540 slide
            ' gives a maximum of 864 by 486. A 1000 by 400 picture has ratios of 1.16 and 0.82, so
            ' its width becomes 864 and its height about 346.
            If shape.ShapeFormat.Width / maxSize.Width >= shape.ShapeFormat.Height / maxSize.Height Then
                shape.ShapeFormat.Width = maxSize.Width
            Else
                shape.ShapeFormat.Height = maxSize.Height
            End If
        End Sub

        Private Shared Function IsPictureOverflowing(pictureSize As SizeF, maxSize As SizeF) As Boolean
            Return pictureSize.Width > maxSize.Width OrElse pictureSize.Height > maxSize.Height
        End Function

        Private Shared Function GetMaxSize(pageSetup As PageSetup) As SizeF
            Dim width = CapToMax(pageSetup.SlideWidth)
            Dim height = CapToMax(pageSetup.SlideHeight)
            Return New SizeF(width, height)
        End Function

        Private Shared Function CapToMax(current As Single) As Single
            Return CSng(current * 0.9)
        End Function
    End Class
End Namespace
