' Imports slides from a PowerPoint file as tombstones to insert or update, then saves them through
' the content service. The public ImportTombstones reads the file on the WPF dispatcher.
' GetTombstonesFromFile finds the presentation if it is already open, or opens it, and builds one
' InsertOrUpdateTombstone per slide from that slide's notes and its single shape. The slide list
' is then checked for duplicate GUIDs and sent to the service in one call. Every failure that is
' foreseen is raised as an ImportExportException with a message about the slide.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports Newtonsoft.Json
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.ContentRepository.Tombstone
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.ContentRepository.Tombstone.TombstoneModel
Imports LorviLin.Engine.Managers
Imports LorviLin.Engine.Managers.Tombstone.Services
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.InsertEdit
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.SQLiteWrapper

Namespace PowerpointToolbox.Tombstone.ImportExport
''' <summary>
''' Only the import entry points and the save step need an instance, for the dispatcher and the
''' service; all parsing and validation is Shared and needs no state.
''' </summary>
Public Class PowerPointImport

    Private Const IDColumnName As String = "ID"
    Private Const CreationDate As String = "CreationDate"
    Private Const LastModificationDate As String = "LastModificationDate"

    ''' <summary>
    ''' These keys are taken out of each slide's JSON before its fields are checked, so they are
    ''' never matched against databaseFields and never passed on in the tombstone's field
    ''' dictionary.
    ''' </summary>
    Private Shared ReadOnly TechnicalFields As String() = {IDColumnName, CreationDate, LastModificationDate}

    Private ReadOnly Property TombstoneService As IContentProviderReadWriteService
    ''' <summary>
    ''' The dispatcher on which the PowerPoint interop work runs; the caller supplies it.
    ''' </summary>
    Private ReadOnly Property Dispatcher As System.Windows.Threading.Dispatcher


    Public Sub New(
    dispatcher As System.Windows.Threading.Dispatcher,
    tombstoneService As IContentProviderReadWriteService
    )
        Me.Dispatcher = dispatcher
        Me.TombstoneService = tombstoneService
    End Sub

    ''' <summary>
    ''' Only tombstones that carry an Id are considered, and they are grouped by Guid. Only the
    ''' first group with more than one member is reported, and the exception stops the import before
    ''' anything is saved.
    ''' </summary>
    Public Shared Sub ThrowIfDuplicateIdsAreFound(tombstones As List(Of InsertOrUpdateTombstone))

        'Find IDs already affected to a Slide, second occurence of an ID is found oudplicate
        Dim duplicateGroup = tombstones. _
            Where(Function(t) t.Id.HasValue). _
            GroupBy(Function(t) t.Guid). _
            FirstOrDefault(Function(g) g.Count > 1)

        If duplicateGroup IsNot Nothing Then
            ' The list is built in slide order, so list position plus one is the slide number; for
            ' example, duplicates at positions 0 and 3 are reported as "1, 4".
            Dim duplicateSlideIndexes =
                duplicateGroup.Select(Function(duplicate) tombstones.IndexOf(duplicate) + 1).ToList

            Dim exceptionMessage As String = String.Format(Messages.PowerPoint.Tombstone.ImportExport.PptImportDuplicateID,
                                duplicateGroup.Key,
                                String.Join(", ", duplicateSlideIndexes))
            Throw New ImportExportException(exceptionMessage)
        End If
    End Sub

    ''' <summary>
    ''' A presentation that was already open is read as it is and left open. One that this call had
    ''' to open is closed afterwards, but only if PresentationsWithWindow(False) still counts more
    ''' than one presentation.
    ''' </summary>
    Public Shared Function GetTombstonesFromFile(
    fileFullPath As String,
    databaseFields As IList(Of IField),
    allDatabaseNames As IList(Of String)
    ) As List(Of InsertOrUpdateTombstone)

        Dim application As Microsoft.Office.Interop.PowerPoint.Application = Engine.PowerPoint.Application
        Dim closeWorkbookWhenOver As Boolean
        Dim pres As Presentation = OpenAndFocus(application, fileFullPath, closeWorkbookWhenOver)
        Dim ret As List(Of InsertOrUpdateTombstone) = GetTombstones(pres, databaseFields, allDatabaseNames)
        ' closeWorkbookWhenOver becomes True only in GetPresentation's fallback path, so a
        ' presentation the user already had open is never closed here.
        If closeWorkbookWhenOver AndAlso application.PresentationsWithWindow(False).Count() > 1 Then
            pres.Close()
        End If
        Return ret
    End Function

    Private Shared Function OpenAndFocus(
    application As Microsoft.Office.Interop.PowerPoint.Application,
    fileFullPath As String,
    ByRef closeWorkbookWhenOver As Boolean
    ) As Presentation
        Dim presentations As Presentations = application.Presentations
        Dim fileName As String = IO.Path.GetFileName(fileFullPath)
        Return GetPresentation(fileFullPath, presentations, fileName, closeWorkbookWhenOver)
    End Function

    ''' <summary>
    ''' A lookup by file name alone can match an open presentation that has the same name but lives
    ''' in another folder; the full path is used only when the presentation has to be opened.
    ''' </summary>
    Private Shared Function GetPresentation(
    fileFullPath As String,
    presentations As Presentations,
    fileName As String,
    ByRef closeWorkbookWhenOver As Boolean
    ) As Presentation
        Dim pres As Presentation
        Try
            ' If no open presentation has that name, the lookup throws, and that exception is what
            ' sends control to the open path.
            pres = presentations.Item(fileName)
        Catch ex As Exception
            closeWorkbookWhenOver = True
            pres = Open(presentations, fileFullPath)
        End Try
        Return pres
    End Function

    Private Shared Function Open(presentations As Presentations, fileFullPath As String) As Presentation
        Try
            ' The arguments are ReadOnly = false, Untitled = false and WithWindow = true, so the
            ' file opens editable in a visible window.
            Dim pres As Presentation = presentations.Open(fileFullPath, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoTrue)
            Return pres
        Catch ex As Exception
            Throw New ImportExportException(Messages.PowerPoint.Tombstone.ImportExport.ImportOpenFileError, ex)
        End Try
    End Function

    Private Shared Function GetTombstones(pres As Presentation, databaseFields As IList(Of IField),
        allDatabaseNames As IList(Of String)) _
        As List(Of InsertOrUpdateTombstone)
        ' The projection keeps the order of the slides, and ThrowIfDuplicateIdsAreFound relies on
        ' that order for its slide numbers.
        Return pres. _
            SlideList. _
            Select(Function(sli) GetTombstone(sli, databaseFields, allDatabaseNames)). _
            ToList
    End Function

    Private Shared Function GetTombstone(
    sli As Slide,
    databaseFields As IList(Of IField),
    allDatabaseNames As IList(Of String)
    ) As InsertOrUpdateTombstone

        Dim tombstoneId As Long?
        Dim databaseName As String
        Dim jsonFields As String
        Dim jsonDictionary As Dictionary(Of String, Object)

        Dim notes As TextRange = PowerPointExport.GetNoteTextRange(sli)
        Dim lineCount As Integer = notes. _
            Paragraphs(). _
            Count

        ' Notes must hold either "databaseName / json" or "id / databaseName / json" as separate
        ' paragraphs; any other paragraph count rejects the slide.
        If lineCount <> 2 AndAlso lineCount <> 3 Then _
                Throw New ImportExportException(String.Format(
                        Messages.PowerPoint.Tombstone.ImportExport.PptImportCouldNotInterpretNotes,
                        sli.SlideIndex
                        ))

        Dim firstNoteLine As String = notes. _
                Paragraphs(1). _
                Text
        ' With three lines and a first line of "42", the tombstone updates id 42. A non-numeric
        ' first line makes Long.Parse raise a FormatException, which is not wrapped. A blank first
        ' line leaves the id empty, so the tombstone is inserted.
        If lineCount = 3 AndAlso Not String.IsNullOrWhiteSpace(firstNoteLine) Then
            tombstoneId = Long.Parse(firstNoteLine)
            databaseName = notes. _
                    Paragraphs(2). _
                    Text. _
                    TrimSpacesAndNewLines()
            jsonFields = notes. _
                    Paragraphs(3). _
                    Text. _
                    TrimSpacesAndNewLines()
        ElseIf lineCount = 3 AndAlso String.IsNullOrWhiteSpace(firstNoteLine) Then
            tombstoneId = Nothing
            databaseName = notes. _
                    Paragraphs(2). _
                    Text. _
                    TrimSpacesAndNewLines()
            jsonFields = notes. _
                    Paragraphs(3). _
                    Text. _
                    TrimSpacesAndNewLines()
        Else
            tombstoneId = Nothing
            databaseName = notes. _
                    Paragraphs(1). _
                    Text. _
                    TrimSpacesAndNewLines()
            jsonFields = notes. _
                    Paragraphs(2). _
                    Text. _
                    TrimSpacesAndNewLines()
        End If

        ' The name is compared as read from the notes, after trimming, against the names the
        ' caller allows.
        If Not allDatabaseNames.Contains(databaseName) Then _
                Throw New ImportExportException(
                        String.Format(
                            Messages.Instance.Tombstone.ImportUnknownDatabasePpt,
                            sli.SlideIndex,
                            databaseName
                            ))

        Try
            ' A parse failure is logged together with the raw JSON and then rethrown unchanged,
            ' not as an ImportExportException.
            jsonDictionary = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(jsonFields)
        Catch ex As Exception
            Log.Fatal(String.Format("Could not deserialize: {0}", jsonFields), ex)
            Throw
        End Try
        Array.ForEach(TechnicalFields, Sub(f) jsonDictionary.Remove(f))

        For Each f In jsonDictionary.Keys
            Dim theRealFieldName As String = f
            ' Each key must match exactly one field whose name for this database equals the key.
            ' No match raises the import error below, and two matches make SingleOrDefault throw.
            Dim databaseField As IField = databaseFields.
                SingleOrDefault(Function(fff) fff.FieldNames.
                                    ContainsKey(databaseName) _
                                    AndAlso fff.FieldNames(databaseName) = theRealFieldName
            )
            If databaseField Is Nothing Then _
                    Throw New ImportExportException(
                        String.Format(
                        Messages.Instance.Tombstone.ImportFieldDoesNotExistOnDatabasePpt,
                        sli.SlideIndex,
                        theRealFieldName,
                        databaseName
                        ))
        Next
        ' A slide with no shapes passes Nothing on to CreateInsertOrUpdateTombstoneFromShape; a
        ' slide with two or more shapes is rejected.
        Dim shape As Shape = GetTombstoneShapeOrThrow(sli)
        Return InsertEditTombstone.CreateInsertOrUpdateTombstoneFromShape(tombstoneId, databaseName, jsonDictionary,
                                                                          shape)
    End Function

    Private Shared Function GetTombstoneShapeOrThrow(sli As Slide) As Shape
        Dim shapes As Shapes = sli.Shapes
        Select Case shapes.Count
            Case Is > 1
                Throw New ImportExportException(String.Format(Messages.PowerPoint.Tombstone.ImportExport.PptImportTooManyShapes,
                                                              sli.SlideIndex))
            Case Is = 1
                Return shapes.Item(1)
            Case Else
                Return Nothing
        End Select
    End Function

    Public Async Function ImportTombstones(fileFullPath As String) _
        As Task(Of List(Of InsertOrUpdateTombstone))
        Dim databaseFields As List(Of IField) = Await (TombstoneServiceProvider.Instance.ContentProviderService. _
            GetOrderedFilterFieldsAsync)
        Dim allDatabaseNames As List(Of String) = TombstoneServiceProvider.Instance.ContentProviderService. _
            GetEditableServiceNames()

        ' MyClass binds the call to this class's overload that takes the field list and the
        ' database names.
        Return Await MyClass.ImportTombstones(fileFullPath, databaseFields, allDatabaseNames)
    End Function

    Public Async Function ImportTombstones(
    fileFullPath As String,
    databaseFields As IList(Of IField),
    allDatabaseNames As IList(Of String)
    ) _
        As Task(Of List(Of InsertOrUpdateTombstone))

        ' The interop work runs on the dispatcher at Background priority. The method awaits the
        ' result, so the parsed list comes back before any validation is done.
        Dim tombstones As List(Of InsertOrUpdateTombstone) = Await Dispatcher.InvokeAsync(
            Function() GetTombstonesFromFile(fileFullPath, databaseFields, allDatabaseNames),
            System.Windows.Threading.DispatcherPriority.Background)

        ' The duplicate check runs before the save, so a file with duplicates saves nothing.
        ThrowIfDuplicateIdsAreFound(tombstones)
        Await TrySaveNewTombstones(tombstones)

        Log.Info("Save Or Update Tombstones succeeded")

        Return tombstones

    End Function

    ''' <summary>
    ''' Known service errors are logged and rewrapped with their PowerPoint-specific message. Any
    ''' other exception gets the generic import-failed message. The specific Catch blocks must stay
    ''' ahead of the general one, or they would never be reached.
    ''' </summary>
    Private Async Function TrySaveNewTombstones(tombstones As List(Of InsertOrUpdateTombstone)) As Task
        Try
            Await TombstoneService.InsertOrUpdateTombstonesAsync(tombstones)
        Catch ex As UnknownIDException
            Log.Fatal(ex.MessageWithRespectToPPT)
            Throw New ImportExportException(ex.MessageWithRespectToPPT, ex)
        Catch ex As MissingRequiredFieldsException
            Log.Fatal(ex.MessageWithRespectToPpt)
            Throw New ImportExportException(ex.MessageWithRespectToPpt, ex)
        Catch ex As Exception
            Log.Fatal("Save Or Update Tombstones failed", ex)
            Throw New ImportExportException(Messages.PowerPoint.Tombstone.ImportExport.ImportFailed, ex)
        End Try
    End Function

End Class

End Namespace
