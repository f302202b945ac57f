' Picks which of several candidate import sources should refresh previously imported data, by
' comparing each candidate with the source information stored in the imported data. ComputeState
' handles the plain cases first: no candidate gives NoSource, and a single candidate is taken as
' is. With several candidates it runs a cascade of filters (export date not older than the stored
' one, then matching sheet id, then matching name for chart exports) and stops at the first filter
' that leaves exactly one source. Each step returns a nullable ConflictState, where Nothing means
' undecided and passes control to the next step.
Imports LorviLin.Common
Imports LorviLin.Common.Logging

Namespace ImportExcel.Source

Public Class ConflictStateFinder

    Private ReadOnly _potentialSources As List(Of IImportSource)
    Private ReadOnly _importedData As LorviLinLink.ILorviLinLink

    Public Sub New(potentialSources As List(Of IImportSource), importedData As LorviLinLink.ILorviLinLink)
        _potentialSources = potentialSources
        _importedData = importedData
    End Sub

    ''' <summary>
    ''' On a conflict this returns at once. Otherwise the preferred source is kept and only
    ''' UpdateResult may change to DateConflict, so the caller still learns which source was picked.
    ''' </summary>
    Public Function ComputeState() As ConflictState
        Dim result = CheckMultipleAndNoSourceConflict()
        If result.HasConflict Then Return result

        If FileIsDifferentAndDateConflicts(result.PreferredSource) Then
            Log.Info("Date conflict detected")
            result.UpdateResult = ImportExcel.UpdateResult.DateConflict
        End If
        Return result
    End Function

    Private Function CheckMultipleAndNoSourceConflict() As ConflictState
        If _potentialSources.Count = 0 Then
            Log.Info("No sources found")
            Return New ConflictState(UpdateResult.NoSource, Nothing, Nothing)
        ElseIf _potentialSources.Count > 1 Then
            Return TryToResolveMultipleSourcesConflict()
        Else
            Return New ConflictState(UpdateResult.Ok, _potentialSources(0), Nothing)
        End If
    End Function

    Private Function TryToResolveMultipleSourcesConflict() As ConflictState

        ' Times are parsed with ExportID.GetTimeFromString and compared, so a source qualifies
        ' when its last export is at or after the stored one. With a stored time T, candidates
        ' exported at T and T+1 pass and one exported at T-1 is dropped.
        Dim sourcesWithDatesEqualOrMoreRecent = GetSourcesWithDatesEqualOrMoreRecent(_potentialSources, _importedData.StoredSourceInformation.Id.StrLastExportDate)

        'Try to make the decision using the export date
        Dim sourceWithDateEqualOrMoreRecent = ResolveConflictIfOnlyOneSourceWithDateEqualOrMoreRecent(sourcesWithDatesEqualOrMoreRecent)
        If sourceWithDateEqualOrMoreRecent IsNot Nothing Then Return sourceWithDateEqualOrMoreRecent

        'Make a list of sources having a date equal to the date of the last import
        Dim sourcesWithExactSameDate = GetSourcesWithExactSameDate(_potentialSources, _importedData.StoredSourceInformation.Id.StrLastExportDate)

        Dim filteredSources As List(Of IImportSource) = Nothing
        ' Leaves filteredSources holding the sheet matches when two or more share the stored sheet
        ' id, or every date-qualified source when none do, for the name filter below.
        Dim resolveConflictOnSheet = FilterOnSheetName(filteredSources, sourcesWithDatesEqualOrMoreRecent, sourcesWithExactSameDate)
        If resolveConflictOnSheet IsNot Nothing Then Return resolveConflictOnSheet

        Dim resolveConflictOnName = FilterOnName(filteredSources, sourcesWithExactSameDate)
        If resolveConflictOnName IsNot Nothing Then Return resolveConflictOnName

        ' Reached when two or more date-qualified sources remain and neither the sheet nor the
        ' name narrowed them to a single chart export.
        Return Conflict("Multiple sources, and we couldn't use any criteria to resolve the conflict down to a single preferred source")
    End Function

    Private Function FileIsDifferentAndDateConflicts(sourceUsedForUpdate As IImportSource) As Boolean

        Dim lastUsedWb = _importedData.StoredSourceInformation.SourceWbPath

        'If the source file is different and its date is older, then warn the user
        Dim sourceWasFoundInDifferentFile = sourceUsedForUpdate.Wb.FullName <> lastUsedWb
        If Not sourceWasFoundInDifferentFile Then
            Return False
        End If

        ' Only a source from another workbook gets here. It conflicts when its LastExportTime is
        ' strictly earlier than the stored export time, so an equal time is accepted.
        Dim importExportTime = ExportID.GetTimeFromString(_importedData.StoredSourceInformation.Id.StrLastExportDate)
        Return sourceUsedForUpdate.LastExportTime < importExportTime
    End Function

    Private Shared Function Conflict(message As String) As ConflictState
        Log.Info($"{message} => CONFLICT")
        ' Every unresolved case, including the one where all candidates are older, is reported as
        ' MultipleSourcesConflict with no preferred source and no duplicates.
        Return New ConflictState(UpdateResult.MultipleSourcesConflict, Nothing, Nothing)
    End Function

    Private Shared Function NoConflict(message As String, preferredSource As IImportSource, duplicatesCandidates As List(Of IImportSource)) As ConflictState
        Log.Info($"{message} => NO conflict")

        Dim duplicates As List(Of IImportSource)
        ' Duplicates are computed only when a candidate list is passed. The date-only resolution
        ' passes Nothing, so its result carries no duplicate list.
        duplicates = If(duplicatesCandidates Is Nothing, Nothing, GetDuplicates(duplicatesCandidates, preferredSource))

        Return New ConflictState(UpdateResult.Ok, preferredSource, duplicates)
    End Function

    Private Shared Function GetDuplicates(duplicatesCandidates As List(Of IImportSource), preferredSource As IImportSource) As List(Of IImportSource)
        ' Duplicates are the other candidates, compared by reference, that sit in the same
        ' workbook as the preferred source, judged by equal Wb.FullName.
        Dim duplicates = duplicatesCandidates.Where(Function(source) source IsNot preferredSource)
        Return GetSourcesWithMatchingWorkbook(duplicates, preferredSource.Wb.FullName)
    End Function

    Private Shared Function GetSourcesWithExactSameDate(sources As IEnumerable(Of IImportSource), dateString As String) As List(Of IImportSource)
        Return sources.Where(Function(source) source.SourceInfo.StrLastExportDate = dateString).ToList()
    End Function

    Private Shared Function GetSourcesWithDatesEqualOrMoreRecent(potentialSources As IEnumerable(Of IImportSource), dateString As String) As List(Of IImportSource)
        Dim imported As Date = ExportID.GetTimeFromString(dateString)
        Return potentialSources.Where(Function(source) ExportID.GetTimeFromString(source.SourceInfo.StrLastExportDate) >= imported).ToList()
    End Function

    ''' <summary>
    ''' Exactly one date-qualified source decides the matter and none means conflict. Two or more
    ''' return Nothing, so the sheet filter runs next.
    ''' </summary>
    Private Shared Function ResolveConflictIfOnlyOneSourceWithDateEqualOrMoreRecent(sourcesWithDatesEqualOrMoreRecent As List(Of IImportSource)) As ConflictState?
        If sourcesWithDatesEqualOrMoreRecent.Count = 1 Then
            Dim source = sourcesWithDatesEqualOrMoreRecent.Single()
            Return NoConflict("Multiple sources were found, but only one with a matching date", source, Nothing)
        End If
        If sourcesWithDatesEqualOrMoreRecent.Count = 0 Then
            Return Conflict("Multiple sources were found, but all of them have older dates")
        End If

        Return Nothing
    End Function

    Private Function FilterOnSheetName(ByRef filteredSources As List(Of IImportSource), sourcesWithDatesEqualOrMoreRecent As List(Of IImportSource), sourcesWithExactSameDate As List(Of IImportSource)) As ConflictState?
        ' With sources A and B qualified by date and only A on the stored sheet id, A is chosen
        ' and its duplicates are taken from the exact-date list.
        filteredSources = GetSourcesWithMatchingSheet(sourcesWithDatesEqualOrMoreRecent, _importedData.StoredSourceInformation.SheetId)
        If filteredSources.Count = 1 Then
            Dim source = filteredSources.Single()
            Return NoConflict("Multiple sources were found, but only one with matching date and sheet", source, sourcesWithExactSameDate)
        End If

        If filteredSources.Count = 0 Then
            Log.Info("Multiple sources were found, but none have both a matching date and sheet => continue trying to find the preferred source using different criteria")
            filteredSources = sourcesWithDatesEqualOrMoreRecent
        End If

        Return Nothing
    End Function

    Private Shared Function GetSourcesWithMatchingSheet(potentialSources As IEnumerable(Of IImportSource), lastUsedSheetId As String) As List(Of IImportSource)
        Return potentialSources.Where(Function(source) source.SheetId = lastUsedSheetId).ToList()
    End Function

    Private Function FilterOnName(filteredSources As List(Of IImportSource), sourcesWithExactSameDate As List(Of IImportSource)) As ConflictState?
        filteredSources = GetSourcesWithMatchingName(filteredSources, _importedData.StoredSourceInformation.SourceName)
        ' A single name match resolves the conflict only for Chart or ChartObject exports. For any
        ' other export type, or for zero or several matches, Nothing is returned and the caller
        ' reports a conflict.
        If filteredSources.Count = 1 Then
            Dim source = filteredSources.Single()
            Dim type As ExportTypes = source.SourceInfo.ExportType
            If type = ExportTypes.Chart OrElse type = ExportTypes.ChartObject Then
                Return NoConflict("Multiple sources, but only one with matching date, sheet and/or chart name", source, sourcesWithExactSameDate)
            End If
        End If
        Return Nothing
    End Function

    Private Shared Function GetSourcesWithMatchingName(potentialSources As IEnumerable(Of IImportSource), lastUsedName As String) As List(Of IImportSource)
        Return potentialSources.Where(Function(source) source.Name = lastUsedName).ToList()
    End Function

    Private Shared Function GetSourcesWithMatchingWorkbook(potentialSources As IEnumerable(Of IImportSource), wbFullName As String) As List(Of IImportSource)
        Return potentialSources.Where(Function(source) source.Wb.FullName = wbFullName).ToList()
    End Function

End Class

End Namespace
