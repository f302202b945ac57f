' How an export sits in Word: inline or free.
Namespace ImportExcel
Public Enum ExportedWordShapeType

    Inline
    Free

End Enum
End Namespace
