' Three arithmetic operations: division, multiplication and sign change.
Namespace ExcelToolbox.Operation
Public Enum OperationType

    Division
    Multiplication
    ChangeSign

End Enum
End Namespace
