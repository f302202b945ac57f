Imports LorviLin.Engine.ImportExcel.LorviLinLink

Namespace ImportExcel.ExportedData
    ''' <summary>
    ''' Base of IExportedShape; ToLorviLinLink turns the exported object into an ILorviLinLink.
    ''' </summary>
    Public Interface IExportedData
        ReadOnly Property ID As String

        Sub Release()

        Function ToLorviLinLink() As ILorviLinLink
    End Interface
End Namespace
