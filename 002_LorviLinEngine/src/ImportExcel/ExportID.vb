' Creates, parses, stores and reads back the id string that marks an Excel range or chart as
' exported, and warns before closing a workbook that an export changed. The id has the form
' _EXPORT31_<type>_<Uid>_<seconds>[__<Uid2>]. It may be followed by _json and serialized link
' data. The constructors build or parse this string, and ReGenerateIDstring must run after any
' part changes. Ranges keep the id as a hidden workbook name with link data in custom document
' properties keyed by Uid, while charts keep id and link data in the alternative text of a hidden
' storage shape or of the chart object's own shape. Each SaveExport reads any existing id,
' refreshes it, writes it back and tags the workbook; once AddWorkbookHandlers is called, the tag
' is cleared on open or save and the user is prompted on close while it remains.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Office = Microsoft.Office
Imports Ninject
Imports LorviLin.Common
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ImportExcel.ExportedData
Imports LorviLin.Engine.ImportExcel.GoToLastExport
Imports LorviLin.Engine.ImportExcel.Helpers
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Message
Imports LorviLin.Engine.Tools.WindowsAPI
Imports LorviLin.Engine.Tools.OfficeWrapper

Namespace ImportExcel

    ''' <summary>
    ''' unique Id for the power ups, to keep track of the exported ranges and charts
    ''' Enables 3 points links to find out whether a range has already been exported
    ''' </summary>
    <Serializable()>
    <ComVisible(True)>
    <SerializedIn("Office Apps", Method.Empty)>
    Public Class ExportID

#Region "Declarations"

        ''' <summary>
        ''' Marks where serialized link data begins in a chart's stored text; the string constructor
        ''' splits on it and parses the text after the first occurrence with
        ''' AdditionalLinkData.FromJson.
        ''' </summary>
        Friend Const AdditionalDataSeparator As String = "_json"
        ''' <summary>
        ''' The parser takes everything after the first occurrence of this separator as Uid2, so
        ''' Uid2 may itself contain single underscores.
        ''' </summary>
        Friend Const Uid2Separator As String = "__"

        Friend Const ExportTag As String = "EXPORT31"

        ''' <summary>
        ''' Every id string starts with this marker, and both StringIsId and the string constructor
        ''' locate an id by it, so changing it would leave stored ids unrecognized.
        ''' </summary>
        Private Const ExportNameBase As String = "_" & ExportTag

        ''' <summary>
        ''' Name of the hidden zero-size rectangle whose alternative text holds a chart's id;
        ''' lookup, duplicate cleanup and removal all find the shape by this name.
        ''' </summary>
        Public Const ChartStorageShapeName As String = "LorviLinExportSave"

        ''' <summary>
        ''' The duplicate cleanup in Save runs only when a chart has more shapes than this; at 50 or
        ''' fewer nothing is removed.
        ''' </summary>
        Private Const MaximumToleratedNumberOfStorageShapes As Integer = 50
#End Region

#Region "Properties / fields"

        ''' <summary>
        ''' Cached id text without link data, rebuilt by ReGenerateIDstring; it goes stale if a
        ''' public field such as Uid2 or ExportType changes without a following ReGenerateIDstring
        ''' call.
        ''' </summary>
        Private _id As String
        ''' <summary>
        ''' Seconds since InitialDate, as produced by GetStringFromTime; it is the date group of the
        ''' id and also the tail of Uid for new ids.
        ''' </summary>
        Public StrLastExportDate As String

        ''' <summary>
        ''' Set only in constructors: a random 0-9999 number followed by the creation time text,
        ''' e.g. 42 and 473385600.5 give 42473385600.5; refreshes change the date group but never
        ''' Uid.
        ''' </summary>
        Public ReadOnly Uid As String
        ''' <summary>
        ''' Empty by default, in which case ReGenerateIDstring leaves out the __ suffix; IDsMatch
        ''' compares it by prefix.
        ''' </summary>
        Public Uid2 As String = ""

        ''' <summary>
        ''' Written into the id as its integer value and read back with CInt when parsed.
        ''' </summary>
        Public ExportType As ExportTypes

        Private _hiddenRangeGuid As String

        ''' <summary>
        ''' RecordHiddenRange sets one of three states: Nothing when no initial range state was
        ''' given, the literal NoHiddenRowNorColumn when nothing was hidden, otherwise a GUID that
        ''' also appears in the hidden range's workbook name. It is not part of the id string.
        ''' </summary>
        Public Property HiddenRangeGuid As String
            Get
                Return _hiddenRangeGuid
            End Get
            Private Set(value As String)
                _hiddenRangeGuid = value
            End Set
        End Property

        ''' <summary>
        ''' None of the storing code in this class writes this value; it is set on the returned
        ''' object by SaveExport or copied from LinkStoredInformation.
        ''' </summary>
        Public NoResizeOnUpdate As Boolean
        ''' <summary>
        ''' Last-destination link data; charts append it to their stored text after _json, while
        ''' ranges keep it in custom document properties under Uid.
        ''' </summary>
        Public AdditionalData As AdditionalLinkData

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Creates a new id: the current time fills StrLastExportDate and also ends Uid, and Uid2
        ''' stays empty.
        ''' </summary>
        Public Sub New(oExportType As ExportTypes)

            ExportType = oExportType
            StrLastExportDate = GetStringFromTime(Date.Now)
            Uid = RandomNumberPartOfId() & StrLastExportDate

            ReGenerateIDstring()

        End Sub

        ''' <summary>
        ''' Returns 0 to 9999 as unpadded decimal text, since the upper bound of Next is exclusive.
        ''' </summary>
        Private Shared Function RandomNumberPartOfId() As String
            Dim rng As New Random
            Return rng.Next(0, 10000).ToString
        End Function

        ''' <summary>
        ''' Rebuilds an id from separate parts; Uid2 passes through ExportIdFixer.FixUid2, and link
        ''' data is created only when a last destination is given.
        ''' </summary>
        Public Sub New(uid As String, uid2 As String, type As ExportTypes, lastExp As String, ByVal lastDestination As LorviLinLink.IExportLastDestination)

            Me.Uid = uid
            Me.ExportType = type
            Me.Uid2 = ExportIdFixer.FixUid2(uid2)
            Me.StrLastExportDate = lastExp

            If lastDestination IsNot Nothing Then

                AdditionalData = New AdditionalLinkData(lastDestination)

            End If

            ReGenerateIDstring()

        End Sub

        ''' <summary>
        ''' Parses stored text, which must contain the _EXPORT31 marker after ExportIdFixer has run;
        ''' otherwise IndexOf returns -1 and Substring throws.
        ''' </summary>
        Public Sub New(exportIdWithAdditionalData As String)
            exportIdWithAdditionalData = ExportIdFixer.FixLinkIfCorrupted(exportIdWithAdditionalData)

            ' Drops anything before the marker, such as a sheet qualifier on a workbook name.
            exportIdWithAdditionalData = exportIdWithAdditionalData.Substring(exportIdWithAdditionalData.IndexOf(ExportNameBase, StringComparison.Ordinal))

            Dim separator As String() = {AdditionalDataSeparator}
            ' idParts(0) is the id proper; idParts(1), when present, is the serialized link data.
            Dim idParts = exportIdWithAdditionalData.Split(separator, StringSplitOptions.None)
            Dim id = idParts(0)

            _id = id

            ' The leading underscore makes groups(0) empty and groups(1) EXPORT31;
            ' _EXPORT31_1_42473385600.5_473385700__ab_7 splits into '', EXPORT31, 1,
            ' 42473385600.5, 473385700, '', ab, 7.
            Dim groups = id.Split(New Char() {"_"c})

            ExportType = CInt(groups(2))
            Uid = groups(3)

            ' A shorter id without a date group leaves StrLastExportDate as Nothing.
            If groups.Length > 4 Then
                StrLastExportDate = groups(4)
            End If

            ' The __ separator produces an empty group, so more than five groups means Uid2 is
            ' present; it is cut from the text rather than taken from groups, which keeps its
            ' inner underscores and yields ab_7 in the example above.
            If groups.Length > 5 Then
                Uid2 = id.Substring(id.IndexOf(Uid2Separator, StringComparison.Ordinal) + 2)
            End If

            If idParts.Length > 1 Then
                Dim jsonOfAdditionalLinkData = idParts(1)
                AdditionalData = AdditionalLinkData.FromJson(jsonOfAdditionalLinkData)
            End If
        End Sub

        ''' <summary>
        ''' Every storage method writes _id rather than the fields, so this must follow any change
        ''' to ExportType, Uid, StrLastExportDate or Uid2. Type 1, Uid 42473385600.5, date 473385700
        ''' and Uid2 ab_7 give _EXPORT31_1_42473385600.5_473385700__ab_7.
        ''' </summary>
        Public Sub ReGenerateIDstring()

            _id = ExportNameBase & "_" & CInt(ExportType) & "_" & Uid & "_" & StrLastExportDate

            If Uid2 <> "" Then _id &= (Uid2Separator & Uid2)

        End Sub

        Friend Function GetIdString() As String
            Return _id
        End Function

        ''' <summary>
        ''' Charts store this full form; ranges store only _id and keep their link data in document
        ''' properties.
        ''' </summary>
        Friend Function GetIdStringWithAdditionalData() As String
            Dim newIdString = _id
            If AdditionalData IsNot Nothing Then newIdString &= AdditionalDataSeparator & AdditionalData.ToJson

            Return newIdString
        End Function

        Friend Function GetLastExportDate() As Date
            Return GetTimeFromString(StrLastExportDate)
        End Function

        ''' <summary>
        ''' Refreshes only the date group; Uid keeps its original creation time.
        ''' </summary>
        Private Sub UpdateTime()

            StrLastExportDate = GetStringFromTime(Date.Now)

            ReGenerateIDstring()

        End Sub

        Private Sub UpdateType(newType As ExportTypes)

            Me.ExportType = newType

            ReGenerateIDstring()

        End Sub


        ''' <summary>
        ''' Reference instant one hour before 2010-01-01 00:00 UTC, so that midnight UTC on that day
        ''' maps to 3600.
        ''' </summary>
        Private Shared ReadOnly InitialDate As Date = New Date(2010, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddHours(-1)
        Public Shared Function GetStringFromTime(ByVal dt As Date) As String

            ' Converting to UTC first makes the value independent of the machine's time zone;
            ' 2010-01-01 01:00 UTC gives 7200.
            Dim sp = New TimeSpan(dt.ToUniversalTime().Ticks - InitialDate.Ticks)

            ' Invariant formatting gives a dot decimal separator and no underscore, which the
            ' underscore-based parser relies on.
            Return sp.TotalSeconds.ToString(CultureInfo.InvariantCulture)
        End Function

        Public Shared Function StringIsId(candidate As String) As Boolean
            ' Recognition is a plain substring test, so a qualified name such as
            ' 'Sheet1'!_EXPORT31_... also counts.
            Return candidate.Contains(ExportNameBase)
        End Function

        Public Shared Function GetTimeFromString(ByVal timeString As String) As Date
            Return InitialDate.AddSeconds(Convert.ToDouble(timeString, CultureInfo.InvariantCulture))
        End Function

        Public Sub Save(chart As Microsoft.Office.Interop.Excel.Chart)
            ' Charts with a usable Shapes collection get a dedicated hidden storage shape;
            ' otherwise the text goes on the chart object's own shape, which requires the chart's
            ' parent to be a ChartObject.
            If chart.IsChartShapesAvailable() Then
                Dim shapes = chart.Shapes

                ' Cleanup runs before the lookup, so when it deletes the storage shapes
                ' GetOrCreateChartStorageShape creates a fresh one.
                TryRemoveDuplicateStorageShapes(shapes)

                Dim storageShape = GetOrCreateChartStorageShape(chart)
                ' Hiding again also covers a storage shape that already existed.
                TryHideShape(storageShape)
                SetAlternativeTextOrThrow(chart, storageShape)
            Else
                Dim chObj As Microsoft.Office.Interop.Excel.ChartObject = chart.Parent

                With chObj.ShapeRange
                    .AlternativeText = GetIdStringWithAdditionalData()
                End With
            End If
        End Sub
#End Region

#Region "alternative text setter"
        Const FailedToModifyAltText As String = "Failed to modify alt text of a shape contained within a chart"

        ''' <summary>
        ''' Writes the text directly and reads it back; only when the read-back differs is the
        ''' copy-and-paste workaround used.
        ''' </summary>
        Private Sub SetAlternativeTextOrThrow(chart As Microsoft.Office.Interop.Excel.Chart, storageShape As Microsoft.Office.Interop.Excel.Shape)
            Dim newAlternativeText = GetIdStringWithAdditionalData()
            storageShape.AlternativeText = newAlternativeText

            If AlternativeTextWasSet(storageShape, newAlternativeText) Then
                Return
            End If

            SetAlternativeTextBeforeInsertingInChart(chart, newAlternativeText, storageShape)
        End Sub

        Private Shared Function AlternativeTextWasSet(storageShape As Microsoft.Office.Interop.Excel.Shape, newAlternativeText As String) As Boolean
            Return storageShape.AlternativeText = newAlternativeText
        End Function

        ''' <summary>
        ''' Builds a new storage shape on a worksheet, where its text can be set, and brings it into
        ''' the chart by copy and paste before deleting the old one. Every failure, including the
        ''' two explicit checks, ends in ReportAltTextProblem, which throws.
        ''' </summary>
        Private Shared Sub SetAlternativeTextBeforeInsertingInChart(chart As MsExcel.Chart, alternativeText As String, oldStorageShape As MsExcel.Shape)
            Try
                Log.Info("Office version does not allow to modify storage shape alternative text, trying the workaround")
                If WorkbookIsInLegacySharedMode(chart) Then
                    Throw New AlternativeTextException("Can't update Excel link info because workbook is in legacy shared mode")
                End If

                Dim worksheet = GetWorksheetForNewShape(chart)
                If worksheet Is Nothing Then
                    Throw New AlternativeTextException("Can't insert or update Excel link info because there's no editable worksheet")
                End If

                ' The temporary shape gets the storage name and the new text; MoveShapeInChart
                ' deletes it once the pasted copy is in the chart.
                Dim newStorageShape = CreateStorageShape(worksheet.Shapes)
                newStorageShape.AlternativeText = alternativeText
                MoveShapeInChart(newStorageShape, chart)

                ' The old shape is deleted only after the pasted copy was found, since
                ' SendLastMatchingShapeToBack throws otherwise.
                oldStorageShape.Delete()
            Catch ex As Exception
                ReportAltTextProblem(ex)
            End Try
        End Sub

        Private Shared Function WorkbookIsInLegacySharedMode(chart As MsExcel.Chart) As Boolean
            Dim workbook = ToolsExcel.GetWorkbook(chart)
            Return workbook.MultiUserEditing
        End Function

        Private Shared Function GetWorksheetForNewShape(chart As MsExcel.Chart) As MsExcel.Worksheet
            Dim workbook = ToolsExcel.GetWorkbook(chart)
            ' First worksheet that is not protected, or Nothing when every worksheet is protected.
            Dim unprotectedWorksheet = workbook.WorksheetsList().FirstOrDefault(Function(sheet) Not sheet.IsProtected())
            Return unprotectedWorksheet
        End Function

        Private Shared Sub MoveShapeInChart(newStorageShapeToCopy As Microsoft.Office.Interop.Excel.Shape, chart As Microsoft.Office.Interop.Excel.Chart)
            ' The active sheet or chart is remembered so the Finally block can reactivate it even
            ' if copying fails.
            Dim oCurrentSheet = chart.Application.ActiveSheetOrChart()
            Try
                ' Paste targets the chart, so the chart is selected first.
                chart.SafeSelect()
                ClipboardAPI.ClipboardWrapper.CopyPasteAction(Sub()
                                                                  newStorageShapeToCopy.Copy()
                                                                  chart.Paste()
                                                              End Sub)

                ' The pasted copy is found by its text and sent behind the chart's other shapes;
                ' only then is the worksheet original deleted.
                SendLastMatchingShapeToBack(chart, newStorageShapeToCopy.AlternativeText)

                newStorageShapeToCopy.Delete()
            Finally
                oCurrentSheet.Activate()
            End Try
        End Sub

        Private Shared Sub SendLastMatchingShapeToBack(chart As MsExcel.Chart, newAlternativeText As String)
            Dim oChartShapes = chart.Shapes.Cast(Of MsExcel.Shape)()
            ' Takes the first shape whose text matches; no match means the paste did not carry the
            ' text, which raises AlternativeTextException.
            Dim pastedShape = oChartShapes.FirstOrDefault(Function(s) s.AlternativeText = newAlternativeText)

            If pastedShape Is Nothing Then
                Throw New AlternativeTextException("Failed to set storage shape Alternative Text")
            End If

            pastedShape.ZOrder(Office.Core.MsoZOrderCmd.msoSendToBack)
        End Sub

        Private Shared Sub ReportAltTextProblem(ex As Exception)
            Dim innerException As Exception = Nothing
            Dim errorMessage As String = FailedToModifyAltText

            ' An AlternativeTextException adds its message to the log text, while any other
            ' exception is logged as the inner exception.
            If TypeOf ex Is AlternativeTextException Then
                errorMessage = $"{FailedToModifyAltText}: {ex.Message}"
            Else
                innerException = ex
            End If

            Log.[Error](errorMessage, innerException)

            Stats.Tracking.StatsTracker.TrackSingleAction(Stats.Tracking.LorviLinActions.UnsuccessfulExcelInfoUpdate)

            ' Whatever the cause, a tracking event is sent and a localized
            ' InvalidOperationException is thrown without the original exception attached.
            Throw New InvalidOperationException(Language.Messages.Instance.Excel.ExcelRelatedLinkFailure)
        End Sub
#End Region

#Region "export type specific storages"

#Region "ranges"

        ''' <summary>
        ''' Stores an id for an exported range in a hidden workbook name, reusing and refreshing the
        ''' id already on the range when there is one. Hidden-range bookkeeping and last-export data
        ''' follow in that order. The workbook is tagged as needing saving whether or not storing
        ''' succeeded, and errors are logged as fatal and rethrown.
        ''' </summary>
        Public Shared Function SaveExport(range As Microsoft.Office.Interop.Excel.Range, exportType As ExportTypes, newUid2 As String, initialRangeState As InitialRangeState,
                                                                                    noResizeOnUpdate As Boolean, additionalData As AdditionalLinkData) As ExportID
            Log.Info("start")

            ' Only the one name that Range.Name returns is examined.
            Dim firstName = GetRangeFirstValidNameIfAny(range)
            Dim worksheet = range.Worksheet
            Dim workbook = CType(worksheet.Parent, Microsoft.Office.Interop.Excel.Workbook)
            Dim workbookNames = workbook.Names

            Try
                Dim id As ExportID
                Dim wsNameFormulaCompatible = worksheet.NameFormulaCompatible()

                If firstName IsNot Nothing AndAlso StringIsId(firstName.Name) Then
                    id = GetIDFromExistingNameAndAppendUid2(firstName.Name, newUid2)
                    UpdateExistingIdAndStoreIt(id, range, exportType, firstName, wsNameFormulaCompatible, workbookNames,
                                               workbook)

                Else
                    id = New ExportID(exportType)
                    StoreExportIdInNewName(id, range, workbookNames, wsNameFormulaCompatible)

                End If

                ' NoResizeOnUpdate is set last and only on the returned object.
                id.RecordHiddenRange(initialRangeState, wsNameFormulaCompatible, workbookNames)
                id.UpdateRangeLastExport(additionalData, range.ParentWorkbook)
                id.NoResizeOnUpdate = noResizeOnUpdate
                Return id

            Catch ex As Exception
                Log.Fatal("failure", ex)
                Throw
            Finally
                TryMarkWbAsNeedSaving(workbook)
            End Try
        End Function

        <DebuggerNonUserCode>
        Private Shared Function GetRangeFirstValidNameIfAny(rng As Microsoft.Office.Interop.Excel.Range) As Microsoft.Office.Interop.Excel.Name
            ' Range.Name throws when the range has no name, and reading name.Name inside the Try
            ' makes any failure to reach the name also return Nothing; DebuggerNonUserCode marks
            ' these expected exceptions as non-user code for the debugger.
            Try
                Dim name = CType(rng.Name, Microsoft.Office.Interop.Excel.Name)
                Dim strName = name.Name
                Return name
            Catch
                Return Nothing
            End Try
        End Function

        Private Sub RecordHiddenRange(rangeState As InitialRangeState, wsNameFormulaCompatible As String, workbookNames As Microsoft.Office.Interop.Excel.Names)
            If rangeState Is Nothing Then
                HiddenRangeGuid = Nothing
            ElseIf rangeState.HiddenRange Is Nothing Then
                HiddenRangeGuid = "NoHiddenRowNorColumn"
            Else
                ' A hidden range that already carries a hidden-range name keeps its GUID, so a
                ' repeated export adds no second name for it.
                Dim alreadyRecordedHiddenRangeGuid = GetAlreadyRecordedHiddenRangeGuid(rangeState.HiddenRange)
                If Not String.IsNullOrEmpty(alreadyRecordedHiddenRangeGuid) Then
                    HiddenRangeGuid = alreadyRecordedHiddenRangeGuid
                Else
                    ' Passes Uid, not the full id, so the hidden-range name stays tied to a value
                    ' that refreshes do not change.
                    HiddenRangeGuid = GenerateHiddenRangeName(Uid, rangeState, wsNameFormulaCompatible, workbookNames)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Adds one new workbook name per call; the return value is only the GUID in N format, 32
        ''' hex digits without hyphens, while HiddenRangeIdentifier builds the full name.
        ''' </summary>
        Public Shared Function GenerateHiddenRangeName(exportId As String, initialRangeState As InitialRangeState, wsNameFormulaCompatible As String, workbookNames As Microsoft.Office.Interop.Excel.Names) As String
            Dim newGuid = Guid.NewGuid().ToString("N")
            Dim identifier = New HiddenRangeIdentifier(exportId, newGuid)

            Dim hiddenRangeFullName = identifier.GetHiddenRangeFullName(wsNameFormulaCompatible)
            AddName(wsNameFormulaCompatible, initialRangeState.HiddenRange, hiddenRangeFullName, workbookNames)

            Return newGuid
        End Function

        ''' <summary>
        ''' Returns Nothing when the range has no name or the name does not parse as a hidden-range
        ''' identifier.
        ''' </summary>
        Private Shared Function GetAlreadyRecordedHiddenRangeGuid(hiddenRange As Microsoft.Office.Interop.Excel.Range) As String
            Dim firstName = GetRangeFirstValidNameIfAny(hiddenRange)
            If firstName Is Nothing Then
                Return Nothing
            End If

            Dim parsedExistingName = HiddenRangeIdentifier.FromName(firstName.Name)
            If parsedExistingName Is Nothing Then
                Return Nothing
            End If

            Return parsedExistingName.HiddenRangeGuid
        End Function


        ''' <exception cref="ArgumentException">Thrown if the name fails to be an ID</exception>
        Private Shared Function GetIDFromExistingNameAndAppendUid2(nameString As String, newUid2 As String) As ExportID
            ' Drops a sheet qualifier such as 'Sheet1'!; the parsing constructor would skip it
            ' too, since it cuts at the marker.
            If nameString.Contains("!") Then
                nameString = nameString.Remove(0, nameString.IndexOf("!", StringComparison.Ordinal) + 1)
            End If

            ' Parse errors from the constructor propagate to SaveExport, which logs and rethrows
            ' them.
            Dim id = New ExportID(nameString)

            ' A non-empty newUid2 replaces the parsed Uid2 entirely; an empty one keeps it.
            If newUid2 <> "" Then
                id.Uid2 = newUid2
                id.ReGenerateIDstring()
            End If
            Return id
        End Function


        Private Shared Sub UpdateExistingIdAndStoreIt(existingId As ExportID, range As Microsoft.Office.Interop.Excel.Range, type As ExportTypes,
                                                                                  ByRef firstName As Microsoft.Office.Interop.Excel.Name, wsNameFormulaCompatible As String,
                                                      workbookNames As Microsoft.Office.Interop.Excel.Names, workbook As Microsoft.Office.Interop.Excel.Workbook)
            Log.Info("edit name")
            ' Time is refreshed first, then the type, and each regenerates _id before the name is
            ' rewritten.
            existingId.UpdateTime()
            existingId.UpdateType(type)

            ' In legacy shared mode the name is deleted and recreated instead of renamed.
            Dim isWbInLegacySharedMode = workbook.MultiUserEditing

            If Not isWbInLegacySharedMode Then
                firstName.Name = existingId._id
            Else
                firstName.Delete()
                StoreExportIdInNewName(existingId, range, workbookNames, wsNameFormulaCompatible)
            End If
        End Sub

        Private Shared Sub StoreExportIdInNewName(idToStore As ExportID, range As Microsoft.Office.Interop.Excel.Range, workbookNames As Microsoft.Office.Interop.Excel.Names,
                                                  wsNameFormulaCompatible As String)
            ' The quoted sheet prefix makes Names.Add create a sheet-level name such as
            ' 'Sheet1'!_EXPORT31_... referring to the range.
            Dim nameString = $"'{wsNameFormulaCompatible}'!{idToStore._id}"
            AddName(wsNameFormulaCompatible, range, nameString, workbookNames)
        End Sub

        Private Shared Sub AddName(wsNameFormulaCompatible As String, range As Microsoft.Office.Interop.Excel.Range, nameString As String, workbookNames As Microsoft.Office.Interop.Excel.Names)

            ' The formula is ='<sheet>'!<address>, with the sheet name in quotes so names
            ' containing spaces or punctuation still parse.
            Dim formula = $"='{wsNameFormulaCompatible}'!{range.SaferAddressLocal()}"

            Log.Info($"adding name: {nameString},    refers to: {formula}")

            ' Passing False as Visible keeps the name out of Excel's name lists shown to the user.
            workbookNames.Add(nameString, formula, False)
        End Sub

#End Region

#End Region

#Region "save chart id"

#Region "saving"

        ''' <summary>
        ''' Refreshes or creates the chart's id, merges new link data and writes everything back
        ''' through Save; the owning workbook is tagged in Finally even when saving throws.
        ''' </summary>
        Friend Shared Function SaveExport(
                             ch As Microsoft.Office.Interop.Excel.Chart,
                             newUid2 As String,
                             additionalData As AdditionalLinkData,
                             noResizeOnUpdate As Boolean) As ExportID

            Log.Info("start")
            Try
                ' Without usable shapes the id can only live on a chart object's shape, so such a
                ' chart on a chart sheet is rejected with a user-facing message.
                If Not ch.IsChartShapesAvailable() Then
                    Log.Info("chart is a new Excel 2016 chart type")
                    If TypeOf ch.Parent Is MsExcel.Workbook Then
                        Throw New ErrorMessageException(Language.Messages.Instance.ExcelWordPptLink.IncompatibleChartInChartSheet)
                    End If
                End If

                ' Reading the id can itself create an empty storage shape, which Save then reuses.
                Dim initialId = GetIdString(ch)
                Dim updatedId As ExportID = UpdateId(initialId, newUid2, additionalData, noResizeOnUpdate)
                updatedId.Save(ch)

                Return updatedId

            Finally
                SaveExportFinally(ch)
            End Try
        End Function

        ''' <summary>
        ''' Walks chart object to worksheet to workbook, or takes a chart sheet's parent workbook
        ''' directly; failures are only logged, so an exception from SaveExport's Try is never
        ''' replaced by one from here.
        ''' </summary>
        Private Shared Sub SaveExportFinally(ch As MsExcel.Chart)
            Try
                Dim wbParent As MsExcel.Workbook

                Dim chObject = TryCast(ch.Parent, Microsoft.Office.Interop.Excel.ChartObject)
                If chObject IsNot Nothing Then
                    Dim oWorksheet = CType(chObject.Parent, Microsoft.Office.Interop.Excel.Worksheet)
                    wbParent = CType(oWorksheet.Parent, Microsoft.Office.Interop.Excel.Workbook)
                Else

                    wbParent = CType(ch.Parent, Microsoft.Office.Interop.Excel.Workbook)
                End If

                TryMarkWbAsNeedSaving(wbParent)
            Catch ex As Exception
                Log.Error("Could not mark workbook as 'need saving'", ex)
            End Try
        End Sub

        ''' <summary>
        ''' An existing id keeps Uid, type and link data but gets a new time; text that is not an id
        ''' yields a new ChartObject id with no link data before merging.
        ''' </summary>
        Private Shared Function UpdateId(initialId As String, newUid2 As String, newAdditionalData As AdditionalLinkData, noResize As Boolean) As ExportID
            Dim id As ExportID

            If StringIsId(initialId) Then
                id = New ExportID(initialId)
                id.UpdateTime()
                If newUid2 <> "" Then
                    id.Uid2 = newUid2
                    id.ReGenerateIDstring()
                End If
            Else
                id = New ExportID(ExportTypes.ChartObject)
            End If

            ' Nothing as new link data keeps whatever the parsed id already carried.
            If newAdditionalData IsNot Nothing Then
                id.UpdateChartAdditionalData(newAdditionalData)
            End If

            id.NoResizeOnUpdate = noResize

            Return id
        End Function

        Public Sub UpdateChartAdditionalData(exportLastDestination As LorviLinLink.IExportLastDestination)
            UpdateChartAdditionalData(New AdditionalLinkData(exportLastDestination))
        End Sub

        Private Sub UpdateChartAdditionalData(newAdditionalData As AdditionalLinkData)
            ' The first link data is taken as is; later data is merged through UpdateFrom rather
            ' than replacing the object.
            If AdditionalData Is Nothing Then
                AdditionalData = newAdditionalData
            Else
                AdditionalData.UpdateFrom(newAdditionalData)
            End If
        End Sub

        ''' <summary>
        ''' Ranges keep link data in the workbook's custom document properties under Uid, so
        ''' refreshing the name's date group does not lose it; Nothing leaves stored data untouched.
        ''' </summary>
        Private Sub UpdateRangeLastExport(newAdditionalData As AdditionalLinkData, workbook As Microsoft.Office.Interop.Excel.Workbook)
            If newAdditionalData Is Nothing Then
                Return
            End If

            Dim customDocumentProperties = New DocumentPropertiesWrapper(workbook.CustomDocumentProperties)

            AdditionalRangeLinkDataStorage.AddOrUpdateEntry(customDocumentProperties, Uid, newAdditionalData)
        End Sub
#End Region

#Region "getting the last export"

        ''' <summary>
        ''' returned as nothing if there was no last export or a criterion is missing in the source excel, excel or word file
        ''' </summary>
        Public Function GetExportLastDestination() As LorviLinLink.IExportLastDestination
            Return AdditionalData?.GetExportLastDestination()
        End Function

#End Region

#Region "get Id"

        ''' <summary>the validity of the ID is checked before at sheet activation or this is a Chart </summary>
        Friend Shared Sub TryToUnsaveExport(rng As Microsoft.Office.Interop.Excel.Range)
            ' Unlike GetRangeFirstValidNameIfAny, a failure reading rng.Name is not caught here,
            ' which is why the summary's precondition matters.
            Dim name = CType(rng.Name, Microsoft.Office.Interop.Excel.Name)
            If RangeNameIsExportId(name) Then
                Try
                    name.Delete()
                Catch
                    'locked worksheets name unsaving fail
                End Try
            End If
            ' Released whether or not the name was an id.
            Marshal.ReleaseComObject(name)
        End Sub

        Friend Shared Sub UnsaveExport(chart As Microsoft.Office.Interop.Excel.Chart)
            ' Repeats until no storage shape is left, since a chart can hold several with the same
            ' name; a failed delete exits the loop so a locked sheet does not retry forever.
            Do
                Dim shape = GetStorageShape(chart)
                If shape Is Nothing Then Exit Do

                Try
                    shape.Delete()

                Catch
                    'locked worksheets name unsaving fail
                    Exit Do
                End Try
                Marshal.ReleaseComObject(shape)
            Loop

        End Sub

        Private Shared Function GetIdString(ch As Microsoft.Office.Interop.Excel.Chart) As String
            Dim id As String

            ' With usable shapes, going through GetOrCreateChartStorageShape means a read adds an
            ' empty storage shape when none exists.
            If ch.IsChartShapesAvailable() Then
                Dim chartStorageShape = GetOrCreateChartStorageShape(ch)
                id = chartStorageShape.AlternativeText
            Else
                If Not TypeOf ch.Parent Is Microsoft.Office.Interop.Excel.Workbook Then
                    Dim chObject = CType(ch.Parent, Microsoft.Office.Interop.Excel.ChartObject)
                    With chObject.ShapeRange
                        id = .AlternativeText
                    End With
                Else
                    ' A chart sheet without usable shapes has no place holding an id, so it gives
                    ' empty text.
                    Return ""
                End If
            End If

            If StringIsId(id) Then Return id

            ' Text that is not an id falls back to the first shape of the chart object's shape
            ' range.
            Return GetV1IdOrEmptyString(ch)
        End Function

        Private Shared Function GetIdString(range As Microsoft.Office.Interop.Excel.Range) As String
            Dim name = GetRangeFirstValidNameIfAny(range)
            If name IsNot Nothing Then
                Dim nameString = name.Name
                If StringIsId(nameString) Then Return nameString
            End If

            ' Returns Nothing rather than empty text when the name is missing or not an id;
            ' HasLink for ranges relies on that.
            Return Nothing
        End Function

        Private Shared Function GetV1IdOrEmptyString(ch As Microsoft.Office.Interop.Excel.Chart) As String
            'old id version
            Dim chObject = TryCast(ch.Parent, Microsoft.Office.Interop.Excel.ChartObject)
            If chObject IsNot Nothing Then

                ' Any COM failure while reading the shape range gives empty text.
                Try
                    Dim sr = chObject.ShapeRange

                    Dim sh = sr.Item(1)
                    Dim s = sh.AlternativeText
                    If StringIsId(s) Then Return s

                Catch
                    Return ""
                End Try

            End If

            Return ""
        End Function

        Friend Shared Function GetChartID(chart As Microsoft.Office.Interop.Excel.Chart) As ExportID
            If chart Is Nothing Then Return Nothing

            Dim strId = GetIdString(chart)
            ' Empty text means no link; anything else is parsed and throws if malformed.
            If String.IsNullOrEmpty(strId) Then Return Nothing

            Return New ExportID(strId)
        End Function

        Friend Shared Function GetRangeID(range As Microsoft.Office.Interop.Excel.Range) As ExportID
            If range Is Nothing Then Return Nothing

            Dim strId = GetIdString(range)
            If String.IsNullOrEmpty(strId) Then Return Nothing

            Dim rangeId = New ExportID(strId)
            Dim documentProperties = New DocumentPropertiesWrapper(range.ParentWorkbook().CustomDocumentProperties)
            ' Link data for ranges comes from custom document properties under Uid, not from the
            ' name.
            rangeId.AdditionalData = AdditionalRangeLinkDataStorage.GetLinkFrom(rangeId.Uid, documentProperties)
            Return rangeId
        End Function

        Friend Sub UpdateFromLastSourceInformation(lastSourceInformation As LinkStoredInformation)
            HiddenRangeGuid = lastSourceInformation.HiddenRangeGuid
            NoResizeOnUpdate = lastSourceInformation.NoResizeOnUpdate
        End Sub

        <DebuggerNonUserCode>
        Private Shared Function GetStorageShape(chart As MsExcel.Chart) As MsExcel.Shape
            Dim chartShapes As MsExcel.Shapes = Nothing
            ' Shapes.Item throws when no shape has that name, which becomes Nothing; only the
            ' Shapes collection is released here, the returned shape is left to the caller.
            Try
                chartShapes = chart.Shapes
                Dim storageShape = chartShapes.Item(ChartStorageShapeName)
                Return storageShape
            Catch
                Return Nothing
            Finally
                If chartShapes IsNot Nothing Then
                    Marshal.ReleaseComObject(chartShapes)
                End If
            End Try
        End Function

        Private Shared Sub TryRemoveDuplicateStorageShapes(shapes As MsExcel.Shapes)
            Try
                Dim shapesCount = shapes.Count
                ' Charts with at most 50 shapes are skipped, and errors are logged so they never
                ' stop Save.
                If shapesCount <= MaximumToleratedNumberOfStorageShapes Then
                    Return
                End If
                RemoveDuplicateStorageShapes(shapes, shapesCount)
            Catch ex As Exception
                Log.Error("unexpected exception", ex)
            End Try
        End Sub

        Private Shared Sub RemoveDuplicateStorageShapes(shapes As MsExcel.Shapes, shapesCount As Integer)
            Log.Info("Trying to remove duplicate storage shapes if any")
            Dim successfullyDeleted As Integer
            Dim failedToDelete As Integer

            ' Goes from last index to first so deleting a shape never shifts an index still to be
            ' visited; every shape with the storage name is deleted, including the one in use, and
            ' Save then creates a new one.
            For i = shapesCount - 1 To 0 Step -1
                Dim sh = New Common.Helpers.Tools.RetryWrapper().RetryFunction(Function() CType(shapes.Cast(Of Object)().ElementAtOrDefault(i), MsExcel.Shape), True)
                Delete(sh, successfullyDeleted, failedToDelete)
            Next

            Log.Info($"duplicate storage shapes: deleted {successfullyDeleted}, failed to delete {failedToDelete}")
        End Sub

        ''' <summary>
        ''' Shapes with other names are skipped but still released; the ByRef counters collect
        ''' successes and failures for the summary log.
        ''' </summary>
        Private Shared Sub Delete(shape As MsExcel.Shape, ByRef successfullyDeletedCount As Integer, ByRef failedToDeleteCount As Integer)
            Try
                If shape.Name <> ChartStorageShapeName Then
                    Return
                End If

                Try
                    shape.Delete()
                    successfullyDeletedCount += 1
                Catch
                    failedToDeleteCount += 1
                End Try
            Finally
                If shape IsNot Nothing Then
                    Marshal.ReleaseComObject(shape)
                End If
            End Try
        End Sub

        Public Shared Function GetOrCreateChartStorageShape(chart As MsExcel.Chart) As MsExcel.Shape
            Dim storageShape = GetStorageShape(chart)
            If storageShape Is Nothing Then
                Return CreateChartStorageShape(chart)
            End If

            Return storageShape
        End Function

        ''' <summary>
        ''' Hides the shape, its fill and its outline; failures are ignored, leaving the shape
        ''' visible but its text still usable.
        ''' </summary>
        Private Shared Sub TryHideShape(shape As MsExcel.Shape)
            Try
                shape.Visible = Office.Core.MsoTriState.msoFalse
                shape.Fill.Visible = Office.Core.MsoTriState.msoFalse
                shape.Line.Visible = Office.Core.MsoTriState.msoFalse
            Catch
            End Try
        End Sub

        Private Shared Function CreateChartStorageShape(chart As MsExcel.Chart) As MsExcel.Shape
            Dim shapes = chart.Shapes

            Return CreateStorageShape(shapes)
        End Function

        Private Shared Function CreateStorageShape(shapes As MsExcel.Shapes) As MsExcel.Shape
            ' A zero-size rectangle at the chart's top-left corner, named so GetStorageShape finds
            ' it and hidden at once.
            Const topCorner As Single = 0
            Const leftCorner As Single = 0
            Const width As Single = 0
            Const height As Single = 0
            Dim newShape = shapes.AddShape(Type:=Office.Core.MsoAutoShapeType.msoShapeRectangle, Left:=leftCorner, Top:=topCorner, Width:=width, Height:=height)
            newShape.Name = ChartStorageShapeName
            TryHideShape(newShape)
            Return newShape
        End Function

        ''' <summary>
        ''' Parses the chart's id, and with usable shapes may create an empty storage shape as a
        ''' side effect.
        ''' </summary>
        Public Shared Function HasLink(chart As Microsoft.Office.Interop.Excel.Chart) As Boolean
            Return GetChartID(chart) IsNot Nothing
        End Function

        Public Shared Function HasLink(range As MsExcel.Range) As Boolean
            ' Checks only the name text, without parsing the id or reading link data.
            Return If(range Is Nothing, False, GetIdString(range) IsNot Nothing)
        End Function
#End Region

#End Region

#Region "Compare IDs"

        ''' <summary>
        ''' Refresh the source sheet guid in the export ID
        ''' </summary>
        Private Sub UpdateSource(source As IImportSource)
            ' Ids of 249 characters or more are left unchanged, and the source is not told about
            ' the export.
            If _id.Length >= 249 Then Return

            ' Uid2 becomes the source's Uid2, an underscore and a random number, e.g. ab and 7
            ' give ab_7, so IDsMatch against the source's ab still succeeds by prefix.
            Uid2 = source.SourceInfo.Uid2 & "_" & RandomNumberPartOfId()
            ReGenerateIDstring()

            source.RecordExport(Uid2)
        End Sub

        ''' <summary>
        ''' Save lastSourceInfo into ID without changing it's ID : no search for a free ID is run (different from Save(rg, source, lastSourceInfo)) 
        ''' </summary>
        Friend Sub ForceLink(shape As IExportedShape, source As IImportSource, pictureAppearance As MsExcel.XlPictureAppearance)
            UpdateSource(source)

            ' The id is refreshed before the stored information is built, so the source has
            ' already recorded the new Uid2.
            Dim storedInfo = New LinkStoredInformation(source, pictureAppearance)
            storedInfo.RecordImportSource(shape)
        End Sub

        ''' <summary>
        ''' Save lastSourceInfo into ID without changing it's ID : no search for a free ID is run (different from Save(rg, source, lastSourceInfo) 
        ''' </summary>
        Friend Sub ForceLink(hw As OfficeObjectsWrappers.PptHyperlinkWrapper, source As IImportSource, pictureAppearance As MsExcel.XlPictureAppearance)
            UpdateSource(source)

            Dim storeInfo = New LinkStoredInformation(source, pictureAppearance)
            storeInfo.RecordImportSource(DirectCast(hw, ExportedPowerPointHyperlink))
        End Sub

        Friend Sub ForceLink(fd As ExportedWordField, source As IImportSource, pictureAppearance As MsExcel.XlPictureAppearance)
            UpdateSource(source)

            Dim storeInfo = New LinkStoredInformation(source, pictureAppearance)
            storeInfo.RecordImportSource(fd)
        End Sub

#End Region

        Friend Function IDsMatch(ouId1 As String, oUid2 As String) As Boolean
            ' True when Uid is equal and either oUid2 is empty or this Uid2 starts with it: Uid2
            ' ab_7 matches ab, and any Uid2 matches an empty oUid2.
            Return Uid = ouId1 AndAlso (Uid2.StartsWith(oUid2) OrElse oUid2 = "")
        End Function

#Region "simplified frequently called functions"

        ''' <summary>Simplified function (array of rng names inside)</summary>
        Friend Shared Function RangeNameHasId(ByRef name As Microsoft.Office.Interop.Excel.Name, oUid As String, oUid2 As String) As Boolean

            ' Wraps the single pair into one-element arrays and returns the bulk result's only
            ' entry.
            Dim oUids = {oUid}
            Dim oUids2 = {oUid2}
            Return RangeNameHasIDs(name, oUids, oUids2)(0)
        End Function

        ''' <summary>safe delete of names (ignore the failure to delete certain names</summary>
        Friend Shared Sub TryDeleteName(name As Microsoft.Office.Interop.Excel.Name)
            Try
                ' Failures, such as on locked sheets, are ignored so callers can delete names in
                ' bulk.
                name.Delete()
            Catch
            End Try
        End Sub


        Private Shared Function RangeNameIsExportId(n As Microsoft.Office.Interop.Excel.Name) As Boolean
            Return StringIsId(n.Name)
        End Function

        ''' <summary>Bulk function (single call to handle a list of names) intended to check for corrupted links</summary>
        Friend Shared Function RangeNameHasIDs(ByRef name As Microsoft.Office.Interop.Excel.Name, oUid As String(), oUid2 As String()) As Boolean()
            ' Every entry starts False and stays so when the name is not an id, when parsing
            ' throws, or when the matching oUid is empty; oUid2 needs at least as many entries as
            ' oUid.
            Dim res(oUid.Count - 1) As Boolean

            If RangeNameIsExportId(name) Then
                Try
                    Dim nm = name.Name
                    'xcl name can have "worksheet.name!id_####" ->  remove "worksheet.name!"
                    nm = nm.Substring(nm.IndexOf(ExportNameBase, StringComparison.Ordinal))
                    Dim id = New ExportID(nm)

                    'check all uids
                    For i = 0 To oUid.Count - 1
                        res(i) = oUid(i) <> "" AndAlso id.IDsMatch(oUid(i), oUid2(i))
                    Next
                Catch
                End Try
            End If

            Return res
        End Function

        Friend Shared Function IsCorruptedLorviLinRangeName(name As Microsoft.Office.Interop.Excel.Name) As Boolean
            ' A name counts as corrupted only when it is an export id or a hidden-range identifier
            ' and ToolsExcel reports it invalid after a sheet move.
            Return (StringIsId(name.Name) OrElse HiddenRangeIdentifier.IsHiddenRangeIdentifier(name.Name)) AndAlso Not ToolsExcel.IsValidAfterSheetMoved(name)
        End Function

        ''' <summary>Simplified function</summary>
        Friend Shared Function ChartHasId(ByRef chart As Microsoft.Office.Interop.Excel.Chart, oUid As String, oUid2 As String) As Boolean
            Dim id = GetChartID(chart)
            ' A chart without an id never matches.
            Return id IsNot Nothing AndAlso id.IDsMatch(oUid, oUid2)
        End Function

        ''' <summary>Bulk function (single call to handle a list of names) intended to check for corrupted links</summary>
        Friend Shared Function ChartHasIDs(ByRef chart As Microsoft.Office.Interop.Excel.Chart, oUid As String(), oUid2 As String()) As Boolean()


            Dim res(oUid.Count - 1) As Boolean

            ' The chart's id is read and parsed once for all pairs; a chart without id gives all
            ' False.
            Dim id = GetChartID(chart)

            For i = 0 To oUid.Count - 1
                res(i) = id IsNot Nothing AndAlso oUid(i) <> "" AndAlso id.IDsMatch(oUid(i), oUid2(i))
            Next

            Return res
        End Function

#End Region

#Region "Warn user before close"

        ''' <summary>
        ''' Follows Excel's workbooks from the add-in's start: a workbook an export changed is tagged,
        ''' the tag is dropped when it is opened or saved, and closing it while tagged warns the user.
        ''' </summary>
        Friend Shared Sub AddWorkbookHandlers(application As MsExcel.Application)
            ' RemoveWorkbookHandlers must detach these same three handlers, so both lists have to
            ' change together.
            AddHandler application.WorkbookOpen, AddressOf WorkbookOpenHandler
            AddHandler application.WorkbookBeforeSave, AddressOf WorkbookBeforeSaveHandler
            AddHandler application.WorkbookBeforeClose, AddressOf TryToWarnUserBeforeClose
        End Sub

        Friend Shared Sub RemoveWorkbookHandlers(application As MsExcel.Application)
            RemoveHandler application.WorkbookOpen, AddressOf WorkbookOpenHandler
            RemoveHandler application.WorkbookBeforeSave, AddressOf WorkbookBeforeSaveHandler
            RemoveHandler application.WorkbookBeforeClose, AddressOf TryToWarnUserBeforeClose
        End Sub

        Private Shared Sub TryToWarnUserBeforeClose(wb As Microsoft.Office.Interop.Excel.Workbook, ByRef cancel As Boolean)
            ' Only workbooks that are tagged and not auto-saving reach the prompt.
            If Not NeedToWarnUser(wb) Then
                Return
            End If
            WarnUserBeforeClose(wb, cancel)
        End Sub

        Private Shared Sub WarnUserBeforeClose(wb As Microsoft.Office.Interop.Excel.Workbook, ByRef cancel As Boolean)
            ' Alternative closes without saving by marking the workbook saved so Excel does not
            ' ask again; Confirmation removes the tag before saving so the saved file does not
            ' carry it; any other answer cancels the close.
            Select Case GetUserConfirmation()
                Case UserChoices.Alternative
                    wb.Saved = True
                Case UserChoices.Confirmation
                    CleanWbOfWarningTag(wb)
                    wb.Save()
                Case Else
                    cancel = True
            End Select
        End Sub

        Private Shared Function NeedToWarnUser(wb As MsExcel.Workbook) As Boolean
            ' Workbooks with AutoSave on are never warned about, even when tagged.
            Return WorkbookNeedSavingMarker.IsTagged(wb) AndAlso Not wb.SafeGetAutoSave()
        End Function

        Private Shared Function GetUserConfirmation() As UserChoices
            ' The prompt service is resolved from the Ninject kernel on each call; the confirm
            ' button is labelled as saving and the alternative as closing without saving.
            Dim userPrompt As UserPrompts.IUserPromptService = NinjectHelpers.NinjectKernel.Get(Of IUserPromptService)()

            Return userPrompt.Warn(New Warnings.UserWarningParameters(Language.Messages.Instance.ExcelWordPptLink.WarnUserBeforeCloseTitle,
                                                                      Language.Messages.Instance.ExcelWordPptLink.WarnUserBeforeCloseText).WithCustomConfirmButtonText(Language.Messages.Instance.ExcelWordPptLink.WarnUserBeforeCloseSave).WithCustomAlternativeButtonText(Language.Messages.Instance.ExcelWordPptLink.WarnUserBeforeCloseWithoutSaving))

        End Function

        Private Class WorkbookNeedSavingMarker
            ''' <summary>
            ''' Tagged means only that this custom document property exists, whatever its value.
            ''' </summary>
            Private Const CustomPropertyname As String = "_EXPORT31_UnSavedTag"

            <DebuggerNonUserCode()>
            Public Shared Sub Tag(wb As MsExcel.Workbook)
                Dim docProp As Object = Nothing
                Dim wbNeedSavingProp As Object = Nothing

                Try
                    docProp = wb.CustomDocumentProperties
                    ' Adds a boolean property with value True that is not linked to content; a
                    ' COMException with HResult &H80004005 is swallowed without logging, while any
                    ' other failure is logged.
                    wbNeedSavingProp = docProp.Add(CustomPropertyname, False,
                                                   Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeBoolean, True)
                Catch comException As COMException When comException.HResult = &H80004005
                    'can't do anything about it, user adds a property with the same name
                Catch ex As Exception
                    Log.Error("Could not tag workbook", ex)
                Finally
                    ' Both COM references are released in Finally whether or not Add succeeded.
                    Com.Release(wbNeedSavingProp, docProp)
                End Try
            End Sub

            <DebuggerNonUserCode()>
            Public Shared Sub UnTag(wb As MsExcel.Workbook)
                Dim docProp As Object = Nothing
                Dim wbNeedSavingProp As Object = Nothing
                Try
                    docProp = wb.CustomDocumentProperties
                    ' Item throws when the property is absent, and the empty Catch turns that into
                    ' a no-op, so untagging an untagged workbook does nothing.
                    wbNeedSavingProp = docProp.Item(CustomPropertyname)
                    wbNeedSavingProp.Delete()

                Catch
                Finally
                    Com.Release(wbNeedSavingProp, docProp)
                End Try
            End Sub

            <DebuggerNonUserCode()>
            Public Shared Function IsTagged(wb As MsExcel.Workbook) As Boolean
                Dim docProp As Object = Nothing
                Dim wbNeedSavingProp As Object = Nothing
                Try
                    docProp = wb.CustomDocumentProperties
                    ' Absence is detected only through Item throwing.
                    wbNeedSavingProp = docProp.Item(CustomPropertyname)
                    Return True
                Catch
                    Return False
                Finally
                    Com.Release(wbNeedSavingProp, docProp)
                End Try

            End Function
        End Class

        Private Shared Sub TryMarkWbAsNeedSaving(wb As MsExcel.Workbook)
            Try
                ' Tag already catches its own errors; this outer Try also guards the Finally
                ' blocks of both SaveExport methods.
                WorkbookNeedSavingMarker.Tag(wb)
            Catch ex As Exception
                Log.Error("Cannot tag workbook", ex)
            End Try
        End Sub

        Private Shared Sub WorkbookBeforeSaveHandler(workB As MsExcel.Workbook, saveAsUi As Boolean, ByRef cancel As Boolean)
            ' Clears the tag before every save, so a workbook saved by any route is no longer
            ' warned about on close.
            CleanWbOfWarningTag(workB)
        End Sub

        Private Shared Sub WorkbookOpenHandler(wb As MsExcel.Workbook)
            ' Clears any tag carried by the opened file, then releases the workbook reference
            ' passed by the event.
            WorkbookNeedSavingMarker.UnTag(wb)
            Marshal.ReleaseComObject(wb)
        End Sub

        Friend Shared Sub CleanWbOfWarningTag(wb As MsExcel.Workbook)
            WorkbookNeedSavingMarker.UnTag(wb)
        End Sub

#End Region

    End Class

End Namespace
