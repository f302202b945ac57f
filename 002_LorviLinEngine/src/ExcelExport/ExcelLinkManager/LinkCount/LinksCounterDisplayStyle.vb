' Lists the five looks of the links counter, including two grey shades.
Namespace ExcelExport.ExcelLinkManager.LinkCount
Public Enum LinksCounterDisplayStyle

    Normal
    Greyed
    GreyedDark

    Green
    Red

End Enum
End Namespace
