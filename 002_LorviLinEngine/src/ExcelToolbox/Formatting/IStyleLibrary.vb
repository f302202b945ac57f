' Declares the list of table style themes and inherits the templates and styles change trigger.
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange

Namespace ExcelToolbox.Formatting
Public Interface IStyleLibrary
    Inherits ITriggersTemplatesAndStylesChange

    ReadOnly Property Themes As IList(Of TableStyle)

End Interface
End Namespace
