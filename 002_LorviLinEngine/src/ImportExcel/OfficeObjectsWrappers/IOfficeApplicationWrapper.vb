Imports LorviLin.Engine.ImportExcel.LorviLinLink

Namespace ImportExcel.OfficeObjectsWrappers
    ''' <summary>
    ''' Wraps an Office application to list LorviLin links, either in the active document or across
    ''' all opened documents.
    ''' </summary>
    Public Interface IOfficeApplicationWrapper
        ' Get all LorviLin objects with UID as names in the active document (active window for Excel, single slides
        ' for PowerPoint)
        Function GetAllExportedDataFromActiveDocument() As List(Of LorviLinLinkBase)

        ' Get all LorviLin objects with UID as names in all opened documents
        Function GetAllExportedDataFromAllOpenedDocuments() As List(Of LorviLinLinkBase)

    End Interface
End Namespace
