Imports Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Modeling.Prepare.PrepareActions
    ''' <summary>
    ''' Selects the first sheet in the collection that accepts selection. Sheets before it that
    ''' refuse are counted as skipped, and the loop stops at the first success.
    ''' </summary>
    Friend Class SelectFirstSheetPrepareAction
        Inherits PrepareAction(Of Sheets)

        Private Const ActionType As PrepareActionType = PrepareActionType.SelectFirstSheet

        Private ReadOnly _report As New SelectFirstSheetReport
        Private ReadOnly _PrepareWaitFormUpdater As New PrepareWaitFormUpdater.WorksheetPrepareWaitFormUpdater(_report, ActionType)

        Friend Overrides ReadOnly Property CheckRange As Boolean
            Get
                Return False
            End Get
        End Property
        
        Friend Overrides ReadOnly Property Description As String
            Get
                Return Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanAction.SelectFirstSheetDescription
            End Get
        End Property

        Protected Overrides Sub Prepare(worksheets As Sheets)
            Dim foundWorksheet As Boolean

            For Each w As Worksheet In worksheets
                _PrepareWaitFormUpdater.InitializeIfNeeded(w)
                Try
                    ' A sheet that cannot be selected raises here. It is logged and counted as
                    ' skipped, and the next sheet is tried.
                    CType(w, _Worksheet).Select()
                    foundWorksheet = True
                Catch ex As Exception
                    Common.Logging.Log.Debug("Prepare : couldn't select sheet because it was hidden. Trying next one.", ex)
                    _report.Skipped += 1
                End Try
                _PrepareWaitFormUpdater.SetProgress()

                ' Progress advances once per sheet tried, so a run that succeeds early never
                ' advances for the remaining sheets.
                If foundWorksheet Then Exit For
            Next

            ' This is also reached for an empty collection, where nothing is counted as skipped.
            If Not foundWorksheet Then
                _report.Failed = True
                _PrepareWaitFormUpdater.Fail()
            End If
        End Sub

        Private Class SelectFirstSheetReport
            Implements PrepareWaitFormUpdater.IPrepareReport

            Public Property Skipped As Integer
            Public Property Failed As Boolean

            Public Function Report(Optional uncaughtException As Boolean = False) As String Implements PrepareWaitFormUpdater.IPrepareReport.Report
                ' Failure overrides any skip count. One skipped sheet uses the singular message
                ' and more than one uses the plural.
                If Failed OrElse uncaughtException Then
                    Return Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.SelectFirstSheetFailure
                ElseIf Skipped = 1 Then
                    Return String.Format(Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.SelectFirstSheetSkipped, Skipped)
                ElseIf Skipped > 1 Then
                    Return String.Format(Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.SelectFirstSheetSkippedPlural, Skipped)
                Else
                    Return Common.Language.Messages.Instance.Excel.Modeling.Clean.CleanReport.SelectFirstSheetSuccess
                End If
            End Function
        End Class
    End Class
End Namespace
