Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.CrossAppMarshaling
Imports LorviLin.Engine.CrossAppMarshaling.LorviLinAddinFinder
Imports LorviLin.Engine.ExcelToolbox.Helpers
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.Exporter
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Stats.Tracking

Namespace ImportExcel
    ''' <summary>
    ''' Sends an Excel source to the selection of the active Word document: a cell as a text field,
    ''' anything else as a picture. Each destination check throws ImpossibleActionMessageException
    ''' carrying the message to show the user; a document other authors are editing is refused.
    ''' </summary>
    Public Class WordExporter
        Inherits ExporterBase

        Private ReadOnly _userPromptService As IUserPromptService
        Private _wordAddin As IWordMethods

        Sub New(excelApplication As MsExcel.Application, workbookSaveHelper As IWorkbookSaveHelper, userPromptService As IUserPromptService)
            MyBase.New(excelApplication, workbookSaveHelper)
            _userPromptService = userPromptService
        End Sub

        ''' <summary>
        ''' One Word running, with no dialog open and a document that can be changed: its selection.
        ''' Nothing when other authors lock the document (they have been named to the user).
        ''' </summary>
        Public Overrides Function IsDestAppReady() As IDestAppSelection
            Log.Info("Exporting to Word")
            Dim found = ToolsWord.GetApplicationAndStatus()
            Dim application = found.Item1
            If application Is Nothing Then ThrowImpossibleActionMessage(GetApplicationMessage(found.Item2))
            If application.Documents.Count = 0 Then ThrowImpossibleActionMessage(Messages.Instance.Word.NoDocumentOpened)

            Dim document = application.ActiveDocument
            If document.ReadOnly Then ThrowImpossibleActionMessage(Messages.Instance.Word.DocumentReadOnly)
            If document.ProtectionType <> MsWord.WdProtectionType.wdNoProtection Then ThrowImpossibleActionMessage(Messages.Instance.Word.DocIsProtected)
            If document.Final Then ThrowImpossibleActionMessage(Messages.Instance.Word.TargetDocumentIsFinal)
            If IsDocumentLockedByAuthors(document, True) Then Return Nothing

            Return New WordSelectionWrapper(application.Selection)
        End Function

        Public Overrides Sub PerformExport(source As IImportSource, destAppSelection As IDestAppSelection, pictureAppearance As MsExcel.XlPictureAppearance, isAdvancedExport As Boolean, options As ExportOptions)
            Log.Info("Word PerformExport: start")
            Dim destination = CType(destAppSelection, WordSelectionWrapper)
            Dim document = destination.ContainingRange.Document
            If IsRangeOrShapeLockedByAuthors(document, destination.ContainingRange, Nothing, True) Then Return

            ' A picture replacing a selected one takes its size first, when asked.
            If options.ResizeBeforeExport AndAlso IsImageExport(source) AndAlso destination.Shape IsNot Nothing Then
                If Not source.ResizeBeforeExport(destination.Shape.Width, destination.Shape.Height) Then Return
            End If

            If source.SourceInfo.AdditionalData Is Nothing Then
                source.SourceInfo.AdditionalData = New AdditionalLinkData(New WordExportLastDestination(document.FullName))
            End If

            Log.Info("Word PerformExport: RecordExport")
            source.RecordExport()
            source.CopyData(pictureAppearance)
            SetWordAddin(destination.Selection.Application)

            Dim message As String
            If source.SourceInfo.ExportType = ExportTypes.CellContent Then
                _wordAddin.ExposedPasteTextInWord(destination.Selection, CType(source, CellSource).Text, source, pictureAppearance)
                message = Messages.Instance.ExcelWordPptLink.ExcelLinkSuccessToasterMessageForTextExport
            Else
                _wordAddin.ExposedPasteInWordAndResize(destination.Selection, source, GetDesiredWidth(source, destination), destination.Shape, pictureAppearance)
                message = Messages.Instance.ExcelWordPptLink.ExcelLinkSuccessToasterMessageForImageExport
            End If
            Log.Info("Word PerformExport: done")
            _wordAddin.DisplayToaster(message)
        End Sub

        ''' <summary>The source's width at the export ratio, kept within the room the selection has.</summary>
        Private Shared Function GetDesiredWidth(source As IImportSource, destination As WordSelectionWrapper) As Single
            Dim width = CSng(EffectiveSettings.Instance.ExportResizeRatio * source.Width)
            Dim room = destination.TryGetAvailableSpace()
            If room.HasValue AndAlso room.Value.Width > 0 Then width = Math.Min(width, room.Value.Width)
            Return width
        End Function

        Protected Overrides Sub TrackStats(options As ExportOptions, importSource As IImportSource)
            Dim metadata As New ExportMetadata(options)
            If options.ResizeBeforeExport Then StatsTracker.TrackSingleAction(LorviLinActions.XLSExportAndResizeWord, metadata)
            StatsTracker.TrackSingleAction(LorviLinActions.XLSExportWord, metadata)
        End Sub

        ''' <summary>
        ''' True when other authors hold locks in the document; they are named to the user when
        ''' asked.
        ''' </summary>
        Public Shared Function IsDocumentLockedByAuthors(document As MsWord.Document, showMsgBoxIfLocked As Boolean) As Boolean
            Return IsLocked(ToolsWord.GetOtherAuthorsOnDocument(document), showMsgBoxIfLocked)
        End Function

        ''' <summary>True when other authors hold locks on the range or on the shapes.</summary>
        Public Shared Function IsRangeOrShapeLockedByAuthors(document As MsWord.Document, range As MsWord.Range, shapes As MsWord.ShapeRange, showMsgBoxIfLocked As Boolean) As Boolean
            Return IsLocked(ToolsWord.GetOtherAuthorsLockingRangeOrShapes(document, range, shapes), showMsgBoxIfLocked)
        End Function

        Private Shared Function IsLocked(otherAuthors As ICollection(Of String), showMsgBoxIfLocked As Boolean) As Boolean
            If otherAuthors.Count = 0 Then Return False
            If showMsgBoxIfLocked Then
                UserDialog.ShowMsgBox(Messages.Instance.Word.WordDocumentLockedBy & vbCrLf & String.Join(vbCrLf, otherAuthors),
                                      MsgBoxStyle.Exclamation Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
            End If
            Return True
        End Function

        Private Shared Function GetApplicationMessage(status As ToolsWord.GetApplicationResult) As String
            Select Case status
                Case ToolsWord.GetApplicationResult.ErrorMoreThanOneInstance
                    Return Messages.Instance.Word.SeveralInstanceDetected
                Case ToolsWord.GetApplicationResult.ErrorModalWindows
                    Return Messages.Instance.Word.ModalFormMustBeClosed
                Case ToolsWord.GetApplicationResult.ErrorNoDocumentOpened
                    Return Messages.Instance.Word.NoDocumentOpened
                Case Else
                    Return Messages.Instance.Word.WordMissing
            End Select
        End Function

        Private Shared Sub ThrowImpossibleActionMessage(message As String)
            Throw New ImpossibleActionMessageException(message)
        End Sub

        ''' <summary>The Word add-in is looked up once and kept for the life of this exporter.</summary>
        Private Sub SetWordAddin(wordApplication As MsWord.Application)
            If _wordAddin IsNot Nothing Then Return
            _wordAddin = (New AddinFinder).GetWordAddinWrapper(wordApplication)
        End Sub
    End Class
End Namespace
