Namespace ImportExcel.ExportedData
    ''' <summary>
    ''' Select and Goto are in brackets because both are Visual Basic keywords.
    ''' </summary>
    Public Interface IExportedShape
        Inherits IExportedData

        ReadOnly Property Name As String

        ''' <summary> Selects the object </summary>
        Sub [Select]()

        ''' <summary> Take focus on the object </summary>
        Sub [Goto]()
    End Interface
End Namespace
