Namespace PowerPoint.Helpers.OpenXml.OpenXmlWrappers
    ''' <summary>
    ''' An Open XML element that may carry a solid fill; SolidFill is Nothing when it has none.
    ''' </summary>
    Public Interface ISolidFillOpenXmlElementWrapper
        ReadOnly Property SolidFill As DocumentFormat.OpenXml.Drawing.SolidFill
    End Interface
End Namespace
