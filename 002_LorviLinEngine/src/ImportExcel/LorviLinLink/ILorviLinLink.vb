Imports System.Windows
Imports LorviLin.Engine.ImportExcel.ExportedData
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.UpdateAll

Namespace ImportExcel.LorviLinLink
    ''' <summary>
    ''' Link between an Excel source and an exported object in a destination document.
    ''' </summary>
    Public Interface ILorviLinLink
        ReadOnly Property PageNumber As String

        ReadOnly Property FileName As String

        Property StoredSourceInformation As LinkStoredInformation

        Property DestinationApplication As ExportDestination

        ReadOnly Property Name As String

        Sub DestroyLink()

        Sub Release()

        Function SelectLinkInPresentation(onError As Action) As Boolean

        Function IsDestAppReady(showMsgBoxIfAuthorLockedInWord As Boolean) As Boolean

        ''' <summary>
        ''' makeSheetsVisible is ByRef, so an answer set while updating one link can be passed on to
        ''' the next.
        ''' </summary>
        Function UpdateSingleImport(potentialSources As List(Of IImportSource), ignoreDateConflicts As Boolean, onlyUpdateState As Boolean, showMsgBoxIfAuthorLockedInWord As Boolean, ByRef makeSheetsVisible As Boolean?) As UpdateResultDetail

        ''' <summary>
        ''' Update this LorviLin link data from passed object (used for all cases: one link to object, many links to one object)
        ''' </summary>
        Sub UpdateDataFromObject(source As IImportSource)

        Property ExportedData As IExportedData

    End Interface
End Namespace
