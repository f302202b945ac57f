' NotHeaderFooter is -1, so the six header and footer kinds take the values 0 to 5.
Namespace ImportExcel
Public Enum HeaderFooterType

    NotHeaderFooter = -1

    EvenPageHeader
    OddPageHeader
    EvenPageFooter
    OddPageFooter
    FirstPageHeader
    FirstPageFooter

End Enum
End Namespace
