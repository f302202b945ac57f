' Exports tombstones into a new PowerPoint presentation saved at a path the user picks.
' ExportTombstones first awaits the tombstones' shape bytes from the content provider service,
' then builds the presentation through the main thread dispatcher. The presentation comes from the
' default template, is saved, is emptied, and gets one slide per tombstone whose notes hold its
' id, database and metadata. Cancelling the dialog or a failed load raises ImportExportException.
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.Pane.ViewModels
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.ImportExport
Imports LorviLin.Common.Language
Imports LorviLin.ContentRepository.Tombstone
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports Office = Microsoft.Office.Core

Namespace PowerpointToolbox.Tombstone.ImportExport
Public Class PowerPointExport
    ''' <summary>
    ''' Slide n gets tombstoneData(n - 1) and tombstonesToExport(n - 1), so both lists must share
    ''' length and order. Each new slide is cleared of its layout's shapes before the tombstone goes
    ''' in, and the file is saved only after the loop.
    ''' </summary>
    Private Shared Sub CreatePresAndPasteTombstones(tombstonesToExport As List(Of TombstoneViewModel), tombstoneData As List(Of Byte()))
        Dim application = Engine.PowerPoint.Application

        Dim createdPres = CreateBlankPresAndSaveItToUserSelectedPath(application)
        Dim slides = createdPres.Slides
        Dim lastLayout = GetLastLayout(createdPres)

        For iSlide = 1 To tombstonesToExport.Count
            Dim createdSlide = slides.AddSlide(iSlide, lastLayout)

            Dim shapes = createdSlide.Shapes

            shapes.Range().Delete()

            TombstoneToolBox.InsertSelectedTombstonesInSlide(New List(Of Byte()) From {tombstoneData(iSlide - 1)}, createdSlide)

            StoreIdAndMetaDataInNotes(tombstonesToExport(iSlide - 1), createdSlide)
        Next
        createdPres.Save()
    End Sub

    ''' <summary>
    ''' Notes text has three lines: tombstone id, database, then the metadata as one-line JSON with
    ''' the Database key removed.
    ''' </summary>
    Private Shared Sub StoreIdAndMetaDataInNotes(tombstone As TombstoneViewModel, slide As MsPowerPoint.Slide)
        Dim textRangeNotes = GetNoteTextRange(slide)
        Dim metaData As Dictionary(Of String, Object) = tombstone.MetaData
        metaData.Remove("Database")
        textRangeNotes.Text = $"{tombstone.Id.Id}{Environment.NewLine}{tombstone.Id.Database}{Environment.NewLine}{Newtonsoft.Json.JsonConvert.SerializeObject(metaData, Newtonsoft.Json.Formatting.None)}"
    End Sub

    Friend Shared Function GetNoteTextRange(slide As MsPowerPoint.Slide) As MsPowerPoint.TextRange
        ' Takes the second shape on the notes page as the notes text.
        Return slide.NotesPage.Shapes(2).TextFrame.TextRange
    End Function

    Private Shared Function CreateBlankPresAndSaveItToUserSelectedPath(application As MsPowerPoint.Application) As MsPowerPoint.Presentation
        Dim destinationPath As String = GetDestinationpathFromUser(application)
        ' A blank path means the dialog was cancelled, and the exception then carries an empty
        ' message.
        If String.IsNullOrWhiteSpace(destinationPath) Then
            Log.Info("Export Tombstones Canceled")
            Throw New ImportExportException()
        End If

        Dim templateDefault As TemplateListDefault = TemplateList.GetInstance(True).GetTemplateListDefault()
        Dim createdPres = templateDefault.CreatePresentationFromDefaultTemplateIfPossible(application.Presentations)
        Try
            createdPres.SaveAs(destinationPath)
        Catch e As Exception
            Log.Fatal($"Could not save presentation as {destinationPath}", e)
            createdPres.Close()
            Throw
        End Try

        Dim slides = createdPres.Slides
        ' Deleting index 1 Count times empties the collection, since each deletion shifts the rest
        ' down; with 3 slides, slide 1 is deleted three times.
        For iSlide = 1 To slides.Count
            slides(1).Delete()
        Next
        Return createdPres
    End Function

    Private Shared Function GetDestinationpathFromUser(application As MsPowerPoint.Application) As String
        With application.FileDialog(Office.MsoFileDialogType.msoFileDialogSaveAs)
            .AllowMultiSelect = False
            .InitialFileName = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "TombstoneExport.pptx")
            .Title = Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportChooseFileTitle


            ' Show returns 0 when the user dismisses the dialog.
            If .Show = 0 Then
                Return ""
            End If
            Return CStr(.SelectedItems.Cast(Of Object)()(0))
        End With
    End Function

    Private Shared Function GetLastLayout(createdPres As MsPowerPoint.Presentation) As MsPowerPoint.CustomLayout
        ' Uses the layout count as a 1-based index to get the last custom layout of the first
        ' design's slide master.
        Return createdPres.Designs(1).SlideMaster.CustomLayouts(createdPres.Designs(1).SlideMaster.CustomLayouts.Count)
    End Function

    Public Shared Async Function ExportTombstones(tombstonesToExport As List(Of TombstoneViewModel)) As Task
        Dim listOfShapes = Await GetTombstoneShapes(tombstonesToExport)
        ' Shape data is loaded before the PowerPoint work, which then runs on the main thread
        ' dispatcher at background priority.
        Await Engine.Instance.MainThreadDispatcher.InvokeAsync(Sub() CreatePresAndPasteTombstones(tombstonesToExport, listOfShapes), System.Windows.Threading.DispatcherPriority.Background)
    End Function

    Private Shared Async Function GetTombstoneShapes(tombstonesToExport As List(Of TombstoneViewModel)) As Task(Of List(Of Byte()))
        Dim ids As List(Of ContentRepository.Tombstone.ITombstoneID)
        Dim selected As List(Of TombStoneIdWithAssociatedShape)

        Try
            ids = tombstonesToExport.Select(Function(t) t.Id).ToList()
            selected = Await DirectCast(TombstoneServiceProvider.Instance.ContentProviderService, IContentProviderReadService).GetOrderedTombstoneShapesAsync(ids)
        Catch ex As Exception
            Log.Fatal("Get tombstones data from db failed", ex)
            ' Any failure while collecting ids or loading shapes is logged and replaced by an
            ' exception with a user-facing message.
            Throw New ImportExportException(Messages.PowerPoint.Tombstone.UserFriendlyExceptions.DatabaseLoadFailed)
        End Try

        Dim selectedShapes As List(Of Byte()) = selected.Select(Function(tuple) tuple.Shape).ToList()

        Return selectedShapes
    End Function
End Class
End Namespace
