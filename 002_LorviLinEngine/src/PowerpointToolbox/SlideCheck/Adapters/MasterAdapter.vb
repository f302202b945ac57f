' Wraps a PowerPoint slide master and turns its shapes and custom layouts into adapter objects
' that share one presentation adapter. Shapes and CustomLayouts are built on first read through
' the inherited Dispatch call and cached in fields. The main-placeholder font query is recomputed
' on every call. Any failure while building the layout list yields an empty list.
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.PowerPoint
Imports LorviLin.Engine.PowerPoint.SlideCheck.Adapters.PotentiallyInvalidComObject
Namespace PowerpointToolbox.SlideCheck.Adapters
    Friend Class MasterAdapter
        Inherits OfficeDispatcher
        Implements IMasterAdapter
        Private ReadOnly _master As Microsoft.Office.Interop.PowerPoint.Master
        Private ReadOnly _presentation As IPresentationAdapter
        Private _shapes As List(Of IShapeAdapter)
        Private _layouts As List(Of ICustomLayoutAdapter)

        Public Sub New(master As Microsoft.Office.Interop.PowerPoint.Master, presentation As IPresentationAdapter)
            _master = master
            _presentation = presentation
        End Sub

        Public ReadOnly Property Shapes As List(Of IShapeAdapter) Implements IMasterAdapter.Shapes
            Get
                If _shapes Is Nothing Then
                    ' Each COM shape is wrapped in a new ShapeAdapter and cast to the interface so
                    ' the list matches the declared element type.
                    _shapes = Dispatch(Of List(Of IShapeAdapter))(Function()
                                                                      Return _master.Shapes.ToList() _
                                                                                        .Select(Function(shape) CType(New ShapeAdapter(shape, _presentation), IShapeAdapter)) _
                                                                                        .ToList()
                                                                  End Function)
                End If
                Return _shapes
            End Get
        End Property


        Public ReadOnly Property CustomLayouts As List(Of ICustomLayoutAdapter) Implements IMasterAdapter.CustomLayouts
            Get
                If _layouts Is Nothing Then _layouts = Dispatch(Of List(Of ICustomLayoutAdapter))(Function() TryBuildLayoutList())
                Return _layouts
            End Get
        End Property

        ''' <summary>
        ''' This is neither cached nor dispatched, so each call looks up the main placeholder again
        ''' and wraps it in a fresh ShapeAdapter. A master without one yields an empty sequence
        ''' rather than Nothing.
        ''' </summary>
        Public Function GetFontsUsedInMainPlaceholder() As IEnumerable(Of LorviLin.Common.Style.FontStyle) Implements IMasterAdapter.GetFontsUsedInMainPlaceholder
            Dim masterPlaceholder = PowerpointToolbox.ShapeManipulation.Formatting.MasterFormat.GetMasterMainPlaceHolderOrNothing(_master)
            If masterPlaceholder Is Nothing Then Return Enumerable.Empty(Of LorviLin.Common.Style.FontStyle)()
            Return New ShapeAdapter(masterPlaceholder, _presentation).GetFontsUsedInShape()
        End Function

        ''' <summary>
        ''' The attribute makes the debugger treat this method as non-user code, so under Just My
        ''' Code stepping passes over it and exceptions caught inside do not interrupt the session.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function TryBuildLayoutList() As List(Of ICustomLayoutAdapter)
            Try
                Dim layouts = _master.CustomLayouts
                Dim list = New List(Of ICustomLayoutAdapter)()
                ' PowerPoint collections are indexed from 1 to Count, so a master with no layouts
                ' never runs the loop body and returns an empty list.
                For i = 1 To layouts.Count
                    list.Add(New CustomLayoutAdapter(layouts(i), _presentation))
                Next
                Return list
            Catch
                Return New List(Of ICustomLayoutAdapter)()
            End Try
        End Function
    End Class
End Namespace
