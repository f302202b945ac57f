Imports LorviLin.Engine.ImportExcel.LorviLinLink

Namespace ImportExcel.OfficeObjectsWrappers
    ''' <summary>
    ''' Update side of a destination application; IDestAppSelection combines it with
    ''' IDestAppForExport.
    ''' </summary>
    Public Interface IDestAppForUpdate

        ''' <summary> Get the selected LorviLinLink objects </summary>
        ''' <returns> An array of objects if something is selected, else Empty array </returns>
        Function GetSelectedLinks() As IEnumerable(Of LorviLinLinkBase)
    End Interface
End Namespace
