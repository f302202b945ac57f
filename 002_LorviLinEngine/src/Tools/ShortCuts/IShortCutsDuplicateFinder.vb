' Contract with a single method, AssertNoDuplicates, that takes a read-only list of ShortCutItem
' values and returns nothing.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.ComponentModel.Composition
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.Base.ShortCuts.ShortCutsActions

Namespace Tools.ShortCuts
Public Interface IShortCutsDuplicateFinder

  Sub AssertNoDuplicates(shortcuts As IReadOnlyList(Of ShortCutItem))

End Interface
End Namespace
