' Lists the shape categories that IShapeSorter selects by; SimpleShape is 0, the default.
Namespace PowerPoint.SlideConverter.Tools
Public Enum ShapeType
    SimpleShape
    MatchedPlaceHolders
    FakePlaceholder
    ExcessPlaceHolderWithContent
    ExcessPlaceHolderEmpty
End Enum
End Namespace
