' String tags on a shape, read and written by key through a default property, so tags(key) works.
Namespace Tools.OfficeWrapper.OfficeShape
Public Interface IShapeTags
    Default Property Item(key As String) As String
End Interface
End Namespace
