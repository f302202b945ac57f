Namespace OfficeAddin.TemplatesAndStylesChange
    ''' <summary>
    ''' An object whose changes to templates or styles are signalled through the change handler it
    ''' holds (the template list, the style library, a template being edited).
    ''' </summary>
    Public Interface ITriggersTemplatesAndStylesChange
        ReadOnly Property TemplatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler
    End Interface
End Namespace
