' Contract with a Drop method and a factory for a RectangleDropOverlay drop zone.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Tools.UI.WPF
Public Interface IDroppableItem

  Sub Drop()

  Function CreateDropZone() As RectangleDropOverlay

End Interface
End Namespace
