' Exposes the SolidFill element of a drawing outline as a read-only property.
Namespace PowerPoint.Helpers.OpenXml.OpenXmlOutlineWrappers
Public Interface ISolidFillFromOutlineOpenXmlElementWrapper
    ReadOnly Property Outline As DocumentFormat.OpenXml.Drawing.SolidFill
End Interface
End Namespace
