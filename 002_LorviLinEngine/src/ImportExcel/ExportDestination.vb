' Export target, Powerpoint (0) or Word (1). The attributes mark serialization by value in charts
' and ranges, so this member order has to stay fixed.
Imports LorviLin.Common.Attributes

Namespace ImportExcel
<SerializedIn("UserSettings", Method.ByName, "")>
<SerializedIn("Excel charts and ranges", Method.ByValue, "")>
<Serializable>
Public Enum ExportDestination

        Powerpoint
        Word

End Enum
End Namespace
