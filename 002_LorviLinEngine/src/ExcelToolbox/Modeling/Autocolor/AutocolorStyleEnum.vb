' Autocolor categories: none, two value kinds, and then three formula families, each split into
' off-book, off-sheet and plain variants.
Namespace ExcelToolbox.Modeling.Autocolor
Public Enum AutocolorStyleEnum

        None

        'Values
        Numeric
        DateOrTime

        'Formulas
        FormulaOffBook
        FormulaOffSheet
        Formula

        'FormulaLink
        FormulaLinkOffBook
        FormulaLinkOffSheet
        FormulaLink

        'FormulaPlug
        FormulaPlugOffBook
        FormulaPlugOffSheet
        FormulaPlug

    End Enum
End Namespace
