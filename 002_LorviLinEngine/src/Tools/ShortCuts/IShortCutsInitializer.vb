Option Explicit On
Option Strict On
Option Infer Off

Imports System.ComponentModel.Composition
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.Base.ShortCuts.ShortCutsActions

Namespace Tools.ShortCuts
Public Interface IShortCutsInitializer

  '''<summary>
  ''' Initialize shortcuts 
  ''' Read shortcut from config file.
  ''' If the Shortcut configurations have yet to be created, it is initialized 
  ''' with the ShortCuts defined in Code.
  ''' </summary>
  Function InitializeShortcuts(category As SupportedApplications, defaultShortCutsInCode As IReadOnlyList(Of ShortCutItem)) As ShortCuts

  ''' <summary>
  ''' Unlike InitializeShortcuts, may return Nothing; teamLocation selects which location is read.
  ''' </summary>
  Function GetShortcutsOrNothing(category As SupportedApplications, teamLocation As Boolean, defaultShortCutsInCode As IReadOnlyList(Of ShortCutItem)) As ShortCuts

End Interface
End Namespace
