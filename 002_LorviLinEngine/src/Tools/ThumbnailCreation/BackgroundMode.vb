' Two background choices: the default background or transparency.
Option Explicit On
Option Strict On
Option Infer Off


Namespace Tools.ThumbnailCreation
Public Enum BackgroundMode
  DefaultBackground
  Transparent
End Enum
End Namespace
