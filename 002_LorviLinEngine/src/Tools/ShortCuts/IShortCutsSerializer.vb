' Contract that pairs Save, which writes a ShortCuts value to a file location, with Deserialize,
' which reads one back and also receives the in-code default shortcuts.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.ComponentModel.Composition
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.Base.ShortCuts.ShortCutsActions

Namespace Tools.ShortCuts
Public Interface IShortCutsSerializer

  Sub Save(fileLocation As String, shortCuts As ShortCuts)

  Function Deserialize(fileLocation As String, defaultShortCutsInCode As IReadOnlyList(Of ShortCutItem)) As ShortCuts

End Interface
End Namespace
