' Contract for stepping through previews. It exposes the current preview as bytes with its width
' and height, flags for earlier and later previews and for hovering, and commands to go back,
' forward or refresh.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows.Input

Namespace Tools.UI.Preview
Public Interface IPreviewable

  ReadOnly Property CurrentPreview As Byte()

  ReadOnly Property HasPreviousPreview As Boolean

  ReadOnly Property HasNextPreview As Boolean

  ReadOnly Property IsHoverable As Boolean

  ReadOnly Property PreviewWidth As Double

  ReadOnly Property PreviewHeight As Double

  ReadOnly Property PreviousPreviewCommand As ICommand

  ReadOnly Property NextPreviewCommand As ICommand

  ReadOnly Property RefreshPreviewCommand As ICommand

End Interface
End Namespace
