' Removes named cell styles whose cell style format index is not referenced by any cell format in
' the workbook stylesheet. Clean reads the stylesheet and collects the xfId values used by
' CellFormats. It turns the unreferenced indices below the format count into style names, then
' deletes every CellStyle with those names. Each deletion increments Report.Success, and because
' Report is created once per instance, counts accumulate over repeated Clean calls. The wrapper's
' cancellation flag is checked between names.
Imports LorviLin.Common
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports LorviLin.Common.Attributes

Namespace Excel.Modeling.Clean.Action
    ''' <summary>
    ''' Represents a clean action to remove unused cell styles
    ''' </summary>
    ''' <seealso cref="ICleanAction" />
    <Serializable>
    <MarshallingAttribute>
    <SerializedIn("Cross domain Marshalling", Method.CrossDomain, "")>
    Friend Class RemoveUnusedStylesCleanAction
        Implements ICleanAction

#Region "Properties"
        ''' <summary>
        ''' Gets the Name
        ''' </summary>
        Public ReadOnly Property Name As String
            Get
                Return "RemoveUnusedStylesCleanAction"
            End Get
        End Property

        ''' <summary>
        ''' Gets the Description
        ''' </summary>
        Public ReadOnly Property Description As String

        ''' <summary>
        ''' Gets the failure message
        ''' </summary>
        Public ReadOnly Property Failure As String

        ''' <summary>
        ''' Gets the value indicating whether the clean action can be performed only cell by cell
        ''' </summary>
        Protected ReadOnly Property IsCellByCell As Boolean = True

        Public Property Report As Data.CleanReport = New Data.CleanReport() Implements ICleanAction.Report
#End Region

#Region "Ctor"
        ''' <summary>
        ''' Initializes a new instance of the <see cref="RemoveUnusedStylesCleanAction"/> class.
        ''' </summary>
        ''' <param name="messages">The messages.</param>
        Public Sub New(messages As Common.Language.UiMessages.ExcelMessages.ModelingMessages.CleanMessages.CleanActionMessages)
            ' Both texts come from the supplied message set and are fixed after construction.
            Description = messages.RemoveUnusedStylesAction
            Failure = messages.UnusedStylesDeletionFailure
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Do the clean action
        ''' </summary>
        ''' <param name="spreadsheetDocumentWrapper">The document to clean.</param>
        Friend Function Clean(spreadsheetDocumentWrapper As SpreadsheetDocumentCleanWrapper) As Data.CleanReport Implements ICleanAction.Clean

            Dim spreadsheetDocument As SpreadsheetDocument = spreadsheetDocumentWrapper.SpreadsheetDocument
            Dim styleSheet As Stylesheet = GetStyleSheet(spreadsheetDocument)
            Dim cellStyleFormats As CellStyleFormats = styleSheet.CellStyleFormats
            Dim count As UInt32Value = cellStyleFormats.Count

            ' Without a count there is no index range to test, so this returns a new report
            ' instead of the accumulated Report.
            If HasNoCellStyleFormats(count) Then Return New Data.CleanReport()

            ' For example, with four style formats and cell formats whose xfId values are 0 and 2,
            ' this set is {0, 2}.
            Dim usedCellStyleFormats As HashSet(Of Int32) = GetUsedCellStyleFormats(styleSheet.CellFormats)
            Dim cellStyles As CellStyles = styleSheet.CellStyles

            ' Styles pointing to the unreferenced indices, here 1 and 3, supply the names.
            Dim namesToRemove As HashSet(Of String) = GetNamesToRemove(count, usedCellStyleFormats, cellStyles)

            For Each nameToRemove In namesToRemove
                ' Cancellation stops before the next name, and styles already removed stay
                ' removed.
                If spreadsheetDocumentWrapper.HasBeenCanceled Then Exit For

                RemoveCellStyleByName(cellStyles, nameToRemove)
            Next

            Return Report
        End Function

        Private Shared Function GetStyleSheet(spreadSheetDocument As SpreadsheetDocument) As Stylesheet
            Dim stylesPart = spreadSheetDocument.WorkbookPart.WorkbookStylesPart
            Return stylesPart.Stylesheet
        End Function

        Private Shared Function HasNoCellStyleFormats(numberOfStyleFormats As UInt32Value) As Boolean
            ' True when the count attribute is absent or holds no value.
            Return numberOfStyleFormats Is Nothing OrElse Not numberOfStyleFormats.HasValue
        End Function

        Private Shared Function GetUsedCellStyleFormats(cellFormats As CellFormats) As HashSet(Of Int32)

            Dim usedCellStyleFormats As New HashSet(Of Int32)()

            For Each cellFormat In cellFormats.Elements(Of CellFormat)()

                ' Cell formats without an xfId add nothing, so they never protect a style format.
                Dim formatId As UInt32Value = cellFormat.FormatId
                If formatId IsNot Nothing AndAlso formatId.HasValue Then
                    usedCellStyleFormats.Add(Convert.ToInt32(formatId.Value))
                End If
            Next

            Return usedCellStyleFormats
        End Function

        Private Shared Function GetNamesToRemove(numberOfStyleFormats As UInt32Value, usedCellStyleFormats As HashSet(Of Int32), cellStyles As CellStyles) As HashSet(Of String)

            ' Indices 0 to count minus one, less those in use; indices at or above count are never
            ' considered.
            Dim idsToRemove As New HashSet(Of Int32)(Enumerable.Range(0, CInt(numberOfStyleFormats.Value)).Except(usedCellStyleFormats))
            Dim namesToRemove As New HashSet(Of String)()

            For Each cellStyle In cellStyles.Elements(Of CellStyle)()

                Dim formatId As UInt32Value = cellStyle.FormatId

                ' A cell style lacking an xfId is never selected for removal.
                If formatId IsNot Nothing AndAlso formatId.HasValue AndAlso idsToRemove.Contains(CInt(formatId.Value)) Then
                    ' The set collapses styles that share a name into one entry.
                    namesToRemove.Add(CStr(cellStyle.Name))
                End If
            Next

            Return namesToRemove
        End Function

        Private Sub RemoveCellStyleByName(cellStyles As CellStyles, nameToRemove As String)

            For Each cellStyle In cellStyles.Elements(Of CellStyle)()

                ' Every style with the matching name is removed and counted separately, so one
                ' name can add more than one success.
                If CStr(cellStyle.Name) = nameToRemove Then
                    cellStyle.Remove()
                    Report.Success += 1
                End If
            Next

        End Sub

#End Region
    End Class
End Namespace
