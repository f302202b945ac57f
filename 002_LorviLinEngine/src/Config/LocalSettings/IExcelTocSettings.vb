' Exposes one setting: the sheet heading cell reference, kept as text.
Namespace Config.LocalSettings
    Public Interface IExcelTocSettings

        Property SheetHeadingCellReference As String

    End Interface
End Namespace
