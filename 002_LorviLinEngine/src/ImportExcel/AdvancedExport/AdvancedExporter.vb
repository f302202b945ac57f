' Opens the advanced export dialog as a modal window, but only when
' ExporterBase.CanUseAdvancedExport(True) allows it; otherwise it returns without showing
' anything. Each call builds a fresh view model, so the dialog starts from the saved settings.
Imports LorviLin.Engine.ImportExcel.AdvancedExport.ViewModels
Imports LorviLin.Engine.ImportExcel.AdvancedExport.Views
Imports LorviLin.Engine.ImportExcel.Exporter
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.ExcelExport
Imports LorviLin.Stats.Tracking

Namespace ImportExcel.AdvancedExport
Public Class AdvancedExporter
  Public Shared Sub OpenWindow(modalWindowDisplayer As IModalWindowDisplayer)
    If Not ExporterBase.CanUseAdvancedExport(True) Then Return
    Dim vm = New AdvancedExportWindowViewModel
    Dim window = New AdvancedExportWindow(vm)
    modalWindowDisplayer.DisplayModal(window)
  End Sub
End Class
End Namespace
