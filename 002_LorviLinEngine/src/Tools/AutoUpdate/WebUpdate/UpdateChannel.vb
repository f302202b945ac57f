' Update channels, sent to the server by enum name. None is -1, so Staging, Beta and Production
' take 0, 1 and 2.
Imports LorviLin.Common.Attributes

Namespace Tools.AutoUpdate.WebUpdate
<SerializedIn("Web requests between client and server (values)", Method.EnumNames, "")>
Public Enum UpdateChannel
    None = -1
    Staging
    Beta
    Production
End Enum
End Namespace
