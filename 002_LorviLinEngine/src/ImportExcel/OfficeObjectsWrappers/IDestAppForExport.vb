Namespace ImportExcel.OfficeObjectsWrappers
    ''' <summary>
    ''' Export side of a destination application; text and image paste each have their own check.
    ''' </summary>
    Public Interface IDestAppForExport
        ' Condition to have possible paste operation
        Function IsCompatibleWithTextExport() As Boolean

        ' Condition to have possible link image paste operation
        Function IsCompatibleWithImageExport() As Boolean

        Function IsDeleted() As Boolean
    End Interface
End Namespace
