' Builds the exporter for a destination, resolving shared services from the Ninject kernel and
' passing each exporter the Excel application plus the services it takes.
Imports System.Runtime.Versioning
Imports LorviLin.Engine.ExcelToolbox.Helpers
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.UI.UserPrompts

Namespace ImportExcel.Exporter
    Public Class ExporterFactory
        Public Shared Function GetExporter(application As Microsoft.Office.Interop.Excel.Application, destination As ExportDestination) As ExporterBase

            Dim workbookSaveHelper As WorkbookSaveHelper = NinjectHelpers.NinjectKernel.Get(Of WorkbookSaveHelper)()
            Dim modalWindowDisplayer As IModalWindowDisplayer = NinjectHelpers.NinjectKernel.Get(Of IModalWindowDisplayer)()
            Dim userPromptService = NinjectHelpers.NinjectKernel.Get(Of IUserPromptService)
            ' All three services are resolved before the branch, though each exporter uses two;
            ' any destination other than PowerPoint or Word returns Nothing, which callers must
            ' handle.
            Select Case destination
                Case ExportDestination.Powerpoint
                    Return New PowerPointExporter(application, workbookSaveHelper, modalWindowDisplayer)
                Case ExportDestination.Word
                    Return New WordExporter(application, workbookSaveHelper, userPromptService)

                Case Else
                    Return Nothing
            End Select
        End Function

    End Class
End Namespace
