' Applies a position to a wrapped shape.
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeShape

Namespace PowerBiV2.Service.Interface
    Public Interface IPositionStrategy
        Sub Apply(shape As IShape)
    End Interface
End Namespace
