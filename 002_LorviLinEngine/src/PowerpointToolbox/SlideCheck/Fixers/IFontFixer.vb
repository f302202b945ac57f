Namespace PowerpointToolbox.SlideCheck.Fixers
    ''' <summary>
    ''' A fixer that sets one font (FontStyle or FontName) on the text it acts on.
    ''' </summary>
    Public Interface IFontFixer(Of T As Common.Style.IFontWithDescription)
        Inherits IFixer

        Property Font As T
    End Interface
End Namespace
