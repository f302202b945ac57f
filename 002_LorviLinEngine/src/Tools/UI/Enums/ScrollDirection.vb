' Two scroll directions, left and right; Left is the default zero value.
Option Explicit On
Option Strict On
Option Infer Off


Namespace Tools.UI.Enums
Public Enum ScrollDirection
  Left
  Right
End Enum
End Namespace
