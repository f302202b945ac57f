' Turns effective settings into Excel export options.
Namespace Config.AccountSettings.EffectiveSettings
    Public Module EffectiveSettingsExtensions
        <System.Runtime.CompilerServices.Extension>
        Function GetExportPictureAppearance(settings As IEffectiveSettings) As Microsoft.Office.Interop.Excel.XlPictureAppearance
            ' When ExportAsPrinted is set, pictures use printer appearance. Otherwise they use
            ' screen appearance.
            Return If(settings.ExportAsPrinted, Microsoft.Office.Interop.Excel.XlPictureAppearance.xlPrinter, Microsoft.Office.Interop.Excel.XlPictureAppearance.xlScreen)
        End Function

    End Module
End Namespace
