' Represents a link kept in a Word field whose result text comes from an Excel cell. Instances are
' created only through TryToCastAsLink, which rejects non-LorviLin fields, fields inside tracked
' deletions and fields whose stored information cannot be read. An update has the Excel add-in
' copy and record the source, then rewrites the field text inside a custom Word undo record. The
' other members work from the field's result range to get the page, document, selection and
' autosave state.
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.CrossAppMarshaling.LorviLinAddinFinder
Imports LorviLin.Engine.ImportExcel.ExportedData
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions.Word
Imports LorviLin.Stats.Tracking

Namespace ImportExcel.LorviLinLink
    Public Class LorviLinLinkWordText
        Inherits LorviLinLinkBase

        Private Sub New(exportedField As ExportedWordField)
            ExportedData = exportedField
            DestinationApplication = ExportDestination.Word
        End Sub

        ''' <summary>
        ''' Returns Nothing rather than throwing for each rejected case, so callers can scan every
        ''' field and keep only the valid links.
        ''' </summary>
        Public Shared Function TryToCastAsLink([field] As Microsoft.Office.Interop.Word.[Field]) As LorviLinLinkWordText
            Dim exportedField = ExportedWordField.ConvertToLorvilinField([field])
            If exportedField Is Nothing Then Return Nothing
            Dim rngMain = exportedField.ResultField.Result
            If IsPartOfRevisionsAndHasBeenDeleted(rngMain) Then Return Nothing
            Return TryCreateWordTextLink(exportedField)
        End Function

        Private Shared Function TryCreateWordTextLink(field As ExportedWordField) As LorviLinLinkWordText
            Dim wordLink = New LorviLinLinkWordText(field)
            Try
                Dim infos = field.GetStoredInformationString()
                wordLink.StoredSourceInformation = New LinkStoredInformation(infos)
                Return wordLink
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Brackets the change in a custom Word undo record. The add-in of the source workbook's
        ''' Excel application copies the source and records the export before the text is replaced.
        ''' Uid2 is copied from the stored information onto the source info first. source must be a
        ''' CellSource, or the CType cast throws.
        ''' </summary>
        Public Overrides Sub UpdateDataFromObject(source As IImportSource)
            StatsTracker.TrackSingleAction(Stats.Tracking.LorviLinActions.WRDItemUpdated)
            Dim appExcel = source.Wb.Application
            Dim appWord = DirectCast(ExportedData, ExportedWordField).ResultField.Application
            ToolsWord.TryToStartCustomRecord(appWord, Messages.Instance.Word.UndoRecord.Update)
            Log.Info("GetExcelAddin")
            Dim excelAddinWrapper = (New AddinFinder).GetExcelAddinWrapper(appExcel)
            excelAddinWrapper.ExposedCopySourceToClipBoardAndRecordExport(source, True, StoredSourceInformation.PictureAppearance)
            source.SourceInfo.Uid2 = StoredSourceInformation.Id.Uid2
            Log.Info("calling ReplaceWordText")
            source.UpdateWordText(DirectCast(ExportedData, ExportedWordField), CType(source, CellSource).Text, StoredSourceInformation.PictureAppearance)
            Log.Info("calling TryToEndCustomRecord")
            ToolsWord.TryToEndCustomRecord(appWord, True, Messages.Instance.Word.UndoRecord.Update)
        End Sub
        Public Overrides ReadOnly Property PageNumber As String
            Get
                Dim pageNum As Integer
                Dim rngField = DirectCast(ExportedData, ExportedWordField).ResultField
                Dim rng = rngField.Result
                pageNum = rng.Information(Microsoft.Office.Interop.Word.WdInformation.wdActiveEndAdjustedPageNumber)

                ' A page number of zero or below is reported as "1".
                If pageNum > 0 Then
                    Return pageNum.ToString()
                Else
                    Return "1"
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property FileName As String
            Get
                Dim wrd = GetDocument()
                Return wrd.FullName
            End Get
        End Property

        Private Function GetDocument() As Microsoft.Office.Interop.Word.Document
            Dim rngField = DirectCast(ExportedData, ExportedWordField).ResultField
            Dim rng = rngField.Result
            ' Range.Parent is cast to a Document, and the file name is taken from its FullName.
            Dim doc = CType(rng.Parent, Microsoft.Office.Interop.Word.Document)
            Return doc
        End Function

        Public Overrides Function IsDestAppReady(showMsgBoxIfAuthorLockedInWord As Boolean) As Boolean
            Dim rngField = DirectCast(ExportedData, ExportedWordField).ResultField
            ' Passes the message-box flag through unchanged; in a batch, only the first link sets
            ' it.
            Return Not WordExporter.IsDocumentLockedByAuthors(rngField.Result.Document, showMsgBoxIfAuthorLockedInWord)
        End Function

        Public Overrides Sub DestroyLink()
            Dim rngField = DirectCast(ExportedData, ExportedWordField).ResultField
            If rngField IsNot Nothing Then
                ' Word's Unlink replaces the field with its current result, so the text stays but
                ' the link is removed.
                rngField.Unlink()
            End If
        End Sub
        Public Overrides Function SelectLinkInPresentation(onError As Action) As Boolean
            Dim exportedWord = DirectCast(ExportedData, ExportedWordField)
            Try
                Dim rngField = exportedWord.ResultField
                Dim rng = rngField.Result
                Dim wrdApp = rng.Application
                Dim wrdWin = wrdApp.ActiveWindow
                wrdWin.ScrollIntoView(rng)
                Dim view = wrdWin.View
                ' Outside normal view, a range in a header or footer is reached by switching the
                ' seek view to the current page footer. The same switch is used for headers.
                If view.Type <> Microsoft.Office.Interop.Word.WdViewType.wdNormalView Then

                    If IsHeaderOrFooter(rng) Then
                        view.SeekView = Microsoft.Office.Interop.Word.WdSeekView.wdSeekCurrentPageFooter
                    End If
                End If
                rng.Select()
                Return True
            Catch ex As Exception
                Log.Error("Could not reach destination", ex)
                If onError IsNot Nothing Then onError()
                Return False
            End Try
        End Function

        Public Overrides Property DestinationHasAutoSaveOn() As Boolean
            Get
                Return GetDocument().SafeGetAutoSave
            End Get
            Set(value As Boolean)
                GetDocument().SafeSetAutoSave(value)
            End Set
        End Property

        Private Shared Function IsHeaderOrFooter(range As Microsoft.Office.Interop.Word.Range) As Boolean
            ' Compares Word's header/footer type for the range against NotHeaderFooter.
            Dim typeHeaderOrFooter = CType(range.Information(Microsoft.Office.Interop.Word.WdInformation.wdHeaderFooterType), HeaderFooterType)
            Return typeHeaderOrFooter <> HeaderFooterType.NotHeaderFooter
        End Function
    End Class

End Namespace
