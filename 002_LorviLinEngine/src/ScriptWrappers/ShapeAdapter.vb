' Wraps a PowerPoint interop Shape behind IInteropShapeAdapter, and the wrapped shape is its only
' state. Every property getter and setter, Name, Right, Bottom and Delete passes straight through
' to that one shape, so every read shows the live slide object and every write changes it at once.
' Right and Bottom are called as methods on the shape, which the imported PptShapeExtensions can
' supply.
Option Strict On
Option Explicit On

Imports Microsoft.Office.Interop.PowerPoint
Imports ScriptWrappers
Imports LorviLin.Engine.Tools.Extensions.PptShapeExtensions

Namespace ScriptWrappers

    Friend Class ShapeAdapter
        Implements IInteropShapeAdapter


        ''' <summary>
        ''' The one wrapped shape, fixed at construction; all members of this adapter act on it.
        ''' </summary>
        Private ReadOnly _shape As Shape

        ''' <summary>
        ''' Keeps the given reference as it is, so changes made to the same shape through other
        ''' references also show through this adapter.
        ''' </summary>
        Public Sub New(shape As Shape)
            _shape = shape
        End Sub

        Public Property Height() As Single Implements IInteropShapeAdapter.Height
            Get
                Return _shape.Height
            End Get
            Set(ByVal Value As Single)
                _shape.Height = Value
            End Set
        End Property

        Public Property Width() As Single Implements IInteropShapeAdapter.Width
            Get
                Return _shape.Width
            End Get
            Set(ByVal Value As Single)
                _shape.Width = Value
            End Set
        End Property

        Public Property Left() As Single Implements IInteropShapeAdapter.Left
            Get
                Return _shape.Left
            End Get
            Set(ByVal Value As Single)
                _shape.Left = Value
            End Set
        End Property

        Public Property Top() As Single Implements IInteropShapeAdapter.Top
            Get
                Return _shape.Top
            End Get
            Set(ByVal Value As Single)
                _shape.Top = Value
            End Set
        End Property

        Public ReadOnly Property Name As String Implements IInteropShapeAdapter.Name
            Get
                Return _shape.Name
            End Get
        End Property

        ''' <summary>
        ''' Evaluated on each call from the shape rather than stored, so the value follows later
        ''' edits to position or size.
        ''' </summary>
        Public Function Right() As Single Implements IInteropShapeAdapter.Right
            Return _shape.Right()
        End Function

        Public Function Bottom() As Single Implements IInteropShapeAdapter.Bottom
            Return _shape.Bottom()
        End Function

        ''' <summary>
        ''' Removes the underlying shape from its slide.
        ''' </summary>
        Public Sub Delete() Implements IInteropShapeAdapter.Delete
            _shape.Delete()
        End Sub
    End Class

End Namespace
