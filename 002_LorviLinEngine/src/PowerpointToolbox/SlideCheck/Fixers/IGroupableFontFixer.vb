Namespace PowerpointToolbox.SlideCheck.Fixers
    ''' <summary>
    ''' A font fixer of one text location; GroupFixerFactory merges those of several warnings that
    ''' set the same font into one GroupedFontFixer.
    ''' </summary>
    Public Interface IGroupableFontFixer(Of T As Common.Style.IFontWithDescription)
        Inherits IFixer

        ReadOnly Property Font As T
    End Interface
End Namespace
