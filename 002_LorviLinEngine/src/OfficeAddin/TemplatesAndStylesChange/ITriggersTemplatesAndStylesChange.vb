Namespace OfficeAddin.TemplatesAndStylesChange
    ''' <summary>
    ''' Something that changes templates or styles (a template list, a style library, a template
    ''' editor) and signals those changes through its handler.
    ''' </summary>
    Public Interface ITriggersTemplatesAndStylesChange
        ReadOnly Property TemplatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler
    End Interface
End Namespace
