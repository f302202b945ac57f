' Wraps a PowerPoint custom layout so callers get its shapes as shape adapters. Each read of
' Shapes goes through Dispatch from the base class. The layout's shapes are copied into a list,
' and each one is wrapped in a new ShapeAdapter that shares this adapter's presentation adapter.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.SlideCheck.Adapters.PotentiallyInvalidComObject
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.SlideCheck.Adapters

    Friend Class CustomLayoutAdapter
        Inherits OfficeDispatcher
        Implements ICustomLayoutAdapter

        Private ReadOnly _customLayout As CustomLayout
        Private ReadOnly _presentation As IPresentationAdapter

        Public Sub New(customLayout As CustomLayout, presentation As IPresentationAdapter)
            _customLayout = customLayout
            _presentation = presentation
        End Sub

        Public ReadOnly Property Shapes As List(Of IShapeAdapter) Implements ICustomLayoutAdapter.Shapes
            Get
                Return Dispatch(AddressOf SoClearer)
            End Get
        End Property

        Private Function SoClearer() As List(Of IShapeAdapter)
            Dim shapesInLayout = _customLayout.Shapes.ToList()
            ' BuildShapeAdapters returns a lazy Select, so ToList makes sure every ShapeAdapter is
            ' created inside the dispatched call. The result is not cached, so each read of Shapes
            ' builds new adapters.
            Return BuildShapeAdapters(shapesInLayout).ToList()
        End Function

        Private Function BuildShapeAdapters(shapesInLayout As List(Of Shape)) As IEnumerable(Of IShapeAdapter)
            Return shapesInLayout.Select(Function(shape) New ShapeAdapter(shape, _presentation))
        End Function

    End Class
End Namespace
