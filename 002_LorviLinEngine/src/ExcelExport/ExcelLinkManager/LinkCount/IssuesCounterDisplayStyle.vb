' Lists the three looks of the issues counter: normal, greyed or red.
Namespace ExcelExport.ExcelLinkManager.LinkCount
Public Enum IssuesCounterDisplayStyle

    Normal
    Greyed

    Red

End Enum
End Namespace
