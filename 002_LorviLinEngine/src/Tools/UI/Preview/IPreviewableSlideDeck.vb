' Extends IPreviewable with a current index, a slide count, and locked and linked flags for the
' current preview.
Option Explicit On
Option Strict On
Option Infer Off


Namespace Tools.UI.Preview
Public Interface IPreviewableSlideDeck : Inherits IPreviewable

  ReadOnly Property IsCurrentLocked As Boolean

  ReadOnly Property IsCurrentLinked As Boolean

  ReadOnly Property CurrentPreviewIndex As Integer

  ReadOnly Property SlidesCount As Integer

End Interface
End Namespace
