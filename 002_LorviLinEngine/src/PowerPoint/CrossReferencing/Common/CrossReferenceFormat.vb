Imports LorviLin.Common.Attributes

Namespace PowerPoint.CrossReferencing.Common
    ''' <summary>
    ''' How a cross-reference to a slide or section is written: by the referenced item's name, its
    ''' number, or a custom formula. Kept in the user settings (one for slides, one for sections); a
    ''' class, so the options pane changes the stored format in place before saving it again.
    ''' </summary>
    <Serializable>
    <SerializedIn("UserSettings", Method.XmlSerializer)>
    Public Class CrossReferenceFormat
        ''' <summary>Name, the first member, until the user picks another.</summary>
        Public Property Type As CrossReferenceFormatType
        ''' <summary>Used when Type is Custom.</summary>
        Public Property CustomFormula As String = String.Empty
    End Class
End Namespace
