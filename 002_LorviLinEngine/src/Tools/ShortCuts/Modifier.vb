' Three modifier values; Shift comes first, so Shift, not None, is this enum's default zero value.
Option Explicit On
Option Strict On
Option Infer Off

Imports LorviLin.Common.Attributes

Namespace Tools.ShortCuts
<Serializable()>
<SerializedIn("Settings")>
Public Enum Modifier
  Shift
  Alt
  None
End Enum
End Namespace
