Imports System.Drawing

Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.CachedColors
    ''' <summary>
    ''' A cached list of colours (theme or custom colours of a presentation).
    ''' </summary>
    Public Interface ICachedColors
        Inherits ICached(Of List(Of Color))
    End Interface
End Namespace
