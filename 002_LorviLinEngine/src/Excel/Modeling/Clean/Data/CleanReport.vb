' Holds the success and failure counters that clean actions increment and return.
Imports LorviLin.Common.Attributes

Namespace Excel.Modeling.Clean.Data

    <Serializable>
    <UISerialization>
    <SerializedIn(Common.Attributes.Method.Send Or Common.Attributes.Method.Receive)>
    Public Class CleanReport

        Public Property Success As Long
        Public Property Failed As Long

    End Class

End Namespace
