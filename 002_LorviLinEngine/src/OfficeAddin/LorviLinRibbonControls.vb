' Collects a ribbon's controls for bulk invalidation. Public RibbonControl fields declared by
' subclasses are found once by reflection and cached. DynamicControls, filled at runtime, is
' appended on each read of AllControls.
Imports System.Reflection

Namespace OfficeAddin
    Public MustInherit Class LorviLinRibbonControls
        Implements ILorviLinRibbonControls

        Private _allControls As IEnumerable(Of RibbonControl)

        Public ReadOnly Property AllControls As IEnumerable(Of RibbonControl)
            Get
                If _allControls Is Nothing Then InitializeAllControls()
                Return _allControls.Concat(DynamicControls)
            End Get
        End Property

        Public ReadOnly Property DynamicControls As List(Of RibbonControl) = New List(Of RibbonControl)

        Private Sub InitializeAllControls()
            Dim fields = Me.GetType().GetFields()

            ' Only public fields whose type is exactly RibbonControl are kept. Their values are
            ' read once here, so a field reassigned after the first AllControls read keeps its old
            ' control in the cache.
            _allControls = fields.Where(Function(field) field.FieldType = GetType(RibbonControl)).Select(Function(field) CType(field.GetValue(Me), RibbonControl)).ToList()
        End Sub

        Public Sub InvalidateAll() Implements ILorviLinRibbonControls.InvalidateAll
            AllControls.ToList().ForEach(Sub(control) control.Invalidate())
        End Sub
    End Class
End Namespace
