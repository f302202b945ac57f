Option Explicit On
Option Strict On
Option Infer Off

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools

Namespace Tools.UI
''' <summary>
''' This interface makes possible to mock the WPF pane host a lot easier
''' </summary>
Public Interface ILorviLinWPFHostForm

  Property CustomTaskPane As CustomTaskPane

  ''' <summary>
  ''' additionalParameter is untyped, so its expected type is up to the implementation.
  ''' </summary>
  Sub CreateTaskPane(collection As CustomTaskPaneCollection, wn As Microsoft.Office.Interop.Word.Window, additionalParameter As Object)

End Interface
End Namespace
