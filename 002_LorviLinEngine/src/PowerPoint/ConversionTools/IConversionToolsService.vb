' Opens the conversion tools or the success pane, each with an optional report of a migration
' between presentations.
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models

Namespace PowerPoint.ConversionTools
    Public Interface IConversionToolsService
        Sub OpenSuccessPane(Optional report As MigrationBetweenPresentationsReport = Nothing)
        Sub OpenConversionTools(Optional report As MigrationBetweenPresentationsReport = Nothing)
    End Interface
End Namespace
