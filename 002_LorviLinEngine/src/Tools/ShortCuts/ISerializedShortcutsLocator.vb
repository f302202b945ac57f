' Contract returning the serialization location string for one SupportedApplications value, with a
' flag for choosing the default config-folder location.
Option Explicit On
Option Strict On
Option Infer Off

Imports LorviLin.Engine.Tools.ShortcutsWPFSettings

Namespace Tools.ShortCuts
Public Interface ISerializedShortcutsLocator

  Function GetSerializationLocation(category As SupportedApplications, useDefaultLocationInConfigFolder As Boolean) As String

End Interface
End Namespace
