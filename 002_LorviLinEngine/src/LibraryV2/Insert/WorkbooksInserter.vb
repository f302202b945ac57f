' Opens each stored workbook from the local cache as its own workbook in Excel, rather than
' merging it into the active one. Usage tracking runs before each attempt, the insertion counter
' is raised only after the file has opened, and any failure is rethrown as a message naming the
' workbook.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Workbook
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.LibraryV2.Tracking
Imports System.Runtime.InteropServices.Marshal


Namespace LibraryV2.Insert
Friend Class WorkbooksInserter
    Implements IItemsInserter

    ReadOnly _cachedWorkbooks As IEnumerable(Of ICache(Of IStoredWorkbook))

    Sub New(cachedWorkbook As ICache(Of IStoredWorkbook))
        Me.New(New ICache(Of IStoredWorkbook)() {cachedWorkbook})
    End Sub

    Sub New(cachedWorkbooks As IEnumerable(Of ICache(Of IStoredWorkbook)))
        Me._cachedWorkbooks = cachedWorkbooks
    End Sub

    Public Sub Insert() Implements IItemsInserter.Insert
        ' A failing workbook stops the loop; workbooks already opened stay open.
        For Each cachedWorkbook In Me._cachedWorkbooks
            Insert(cachedWorkbook)
        Next
    End Sub

    Private Shared Sub Insert(cachedWorkbook As ICache(Of IStoredWorkbook))
        NinjectKernel.Get(Of ILibraryInsertionTracking)().TrackInsertion(cachedWorkbook)
        Try
            Dim contentFile = cachedWorkbook.CachedStorageUnit.GetContentFile

            Dim allWorkbooks As Workbooks = Engine.Excel.Application.Workbooks
            ' Events are switched on before Open, so the opened workbook's event handlers can run
            ' during and after opening.
            Engine.Excel.Application.EnableEvents = True

            Dim workbook As Workbook = allWorkbooks.Open(contentFile.FullName)

            TryToRemoveReadOnlyFromWindowCaption(workbook, allWorkbooks)

            NinjectKernel.Get(Of IInsertionsCounter).IncrementCounter(cachedWorkbook.StoredItem)
        Catch ex As Exception
            Throw New Common.Exceptions.ErrorMessageException(
                String.Format(Common.Language.Messages.LibraryV2.Insert.CouldNotInsertWorkbook, cachedWorkbook.StoredItem.Name), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Switches activation to the first other open workbook and then back to the new one; with no
    ''' other workbook only the final Activate runs, and any error is ignored because the file is
    ''' already open.
    ''' </summary>
    Private Shared Sub TryToRemoveReadOnlyFromWindowCaption(workbook As Workbook, allWorkbooks As Workbooks)
        Try
            For Each otherWorkbook As Workbook In allWorkbooks
                If otherWorkbook IsNot workbook Then
                    otherWorkbook.Activate()

                    Exit For
                End If
            Next

            workbook.Activate()
        Catch
            ' Do not care
        End Try
    End Sub
End Class
End Namespace
