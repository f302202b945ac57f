' Where a reference points: nowhere external, to another sheet, or to another book.
Namespace ExcelToolbox.Modeling.Autocolor
Public Enum ExternalReferenceType

    None
    Offsheet
    Offbook

End Enum
End Namespace
