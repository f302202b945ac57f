Option Explicit On
Option Strict On
Option Infer Off


Namespace Tools.ThumbnailCreation
''' <summary>
''' Fixed is the zero value, so an unset SizingMode field means Fixed.
''' </summary>
Public Enum SizingMode
  Fixed 'user defined
  Bounded ' max width and max height
  Stretch ' for each shape, the customData.plhDef default
End Enum
End Namespace
