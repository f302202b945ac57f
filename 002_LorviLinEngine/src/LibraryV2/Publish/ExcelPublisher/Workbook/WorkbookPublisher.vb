' Publishes an entire Excel workbook through the shared Excel publishing base and exposes it
' through IPublisher. The publish name is taken from the workbook's file name without its
' extension. Both interface members hand the work to the base class.
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Storage
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits

Namespace LibraryV2.Publish.ExcelPublisher.Workbook

    Friend Class WorkbookPublisher
        Inherits ExcelPublisher
        Implements IPublisher

        ''' <summary>
        ''' Kept for the publisher's lifetime and handed to the base routine when PublishAsync runs.
        ''' </summary>
        Private ReadOnly _workbookToPublish As Microsoft.Office.Interop.Excel.Workbook

        Public Sub New(workbookToPublish As Microsoft.Office.Interop.Excel.Workbook, publishDirectoryPath As StructuredPath)
            ' The name must be computed statically because the base constructor runs before the
            ' field is assigned; for example, "Report.xlsx" yields "Report".
            MyBase.New(GetWorkbookName(workbookToPublish), publishDirectoryPath)
            Me._workbookToPublish = workbookToPublish
        End Sub

        Public Shared Function FromCurrentWorkbook(publishDirectoryPath As StructuredPath) As WorkbookPublisher
            ' Whichever workbook is active at call time is captured, not one chosen later.
            Dim workbook As Microsoft.Office.Interop.Excel.Workbook = Engine.Excel.Application.ActiveWorkbook
            Return New WorkbookPublisher(workbook, publishDirectoryPath)
        End Function

        Private Shared Function GetWorkbookName(workbook As Microsoft.Office.Interop.Excel.Workbook) As String
            Return IO.Path.GetFileNameWithoutExtension(workbook.Name)
        End Function

        ''' <summary>
        ''' Shadows lets the base method satisfy the interface member under the same name.
        ''' </summary>
        Public Shadows Function IsOverrideUnNecessaryOrAuthorizedByUser() As Boolean Implements IPublisher.IsOverrideUnNecessaryOrAuthorizedByUser
            Return MyBase.IsOverrideUnNecessaryOrAuthorizedByUser()
        End Function

        Public Async Shadows Function PublishAsync() As Task(Of IDistantStorageUnit) Implements IPublisher.PublishAsync
            ' publish the whole workbook
            Return Await PublishWholeWorkbookAsync(_workbookToPublish, Nothing, Nothing)
        End Function

    End Class
End Namespace
