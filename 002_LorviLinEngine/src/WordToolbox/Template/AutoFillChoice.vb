' Plain serializable record for one choice of an auto-fill option: its id, display name and the id
' of its owning option.
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Attributes.Method

Namespace WordToolbox.Template
<SerializedIn("AutoFillOptionSet", Serializable, "In Word documents custom XML part")> <Serializable>
Public Class AutoFillChoice
    Public Property Id As String
    Public Property Name As String
    Public Property OptionId As String
End Class
End Namespace
