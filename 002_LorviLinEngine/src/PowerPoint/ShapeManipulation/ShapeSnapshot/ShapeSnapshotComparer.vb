' Compares a before and an after snapshot of the same shape and reports which size values or which
' axis positions moved. Every value is compared with AlmostEquals and a tolerance of 0.00001, so
' tiny floating-point drift between reads does not count as a change. Both snapshots are supplied
' at construction and never replaced, so each property is recomputed on every read from the same
' pair.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools.Extensions
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ShapeManipulation.ShapeSnapshot
Public Class ShapeSnapshotComparer
    Public ReadOnly Property SnapshotBefore As ShapeSizeAndPosition
    Public ReadOnly Property SnapshotAfter As ShapeSizeAndPosition

    Public Sub New(snapshotBefore As ShapeSizeAndPosition, snapshotAfter As ShapeSizeAndPosition)
        Me.SnapshotBefore = snapshotBefore
        Me.SnapshotAfter = snapshotAfter
    End Sub

    Public ReadOnly Property HeightChanged As Boolean
        Get
            Return Not SnapshotAfter.Height.AlmostEquals(SnapshotBefore.Height, 0.00001F)
        End Get
    End Property

    Public ReadOnly Property WidthChanged As Boolean
        Get
            Return Not SnapshotAfter.Width.AlmostEquals(SnapshotBefore.Width, 0.00001F)
        End Get
    End Property

    Public ReadOnly Property HorizontalPropertiesChanged As Boolean
        Get
            ' The result is true when any of Left, HorizontalCenter or Right differs. For example,
            ' widening a shape to the right keeps Left but moves HorizontalCenter and Right, so
            ' this reports true even though the shape did not move.
            Return Not (SnapshotAfter.Left.AlmostEquals(SnapshotBefore.Left, 0.00001F) AndAlso
                        SnapshotAfter.HorizontalCenter.AlmostEquals(SnapshotBefore.HorizontalCenter, 0.00001F)
                        ) OrElse
                        Not SnapshotAfter.Right.AlmostEquals(SnapshotBefore.Right, 0.00001F)
        End Get
    End Property

    Public ReadOnly Property VerticalPropertiesChanged As Boolean
        Get
            ' This is the vertical counterpart of the check above: a change in Top, VerticalMiddle
            ' or Bottom alone is enough.
            Return Not (SnapshotAfter.Top.AlmostEquals(SnapshotBefore.Top, 0.00001F) AndAlso
                        SnapshotAfter.VerticalMiddle.AlmostEquals(SnapshotBefore.VerticalMiddle, 0.00001F)
                        ) OrElse
                        Not SnapshotAfter.Bottom.AlmostEquals(SnapshotBefore.Bottom, 0.00001F)
        End Get
    End Property
End Class
End Namespace
