' Removes the workbook's defined names whose formula text matches any enabled corruption rule.
' Each constructor flag switches one rule on independently. The whole DefinedNames collection is
' filtered first, then the resulting snapshot is removed name by name, with successes and failures
' counted in Report and the loop stopping early on cancellation. A failed removal is logged and
' counted without stopping the loop.
Imports System.Text.RegularExpressions
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Logging
Imports CleanReport = LorviLin.Engine.Excel.Modeling.Clean.Data.CleanReport
Imports CleanActionMessages = LorviLin.Common.Language.UiMessages.ExcelMessages.ModelingMessages.CleanMessages.CleanActionMessages

Namespace Excel.Modeling.Clean.Action

    ''' <summary>
    ''' Deletes corrupted names: invalid (#REF!) or unavailable (#N/A) references, FactSet and Capital IQ names
    ''' </summary>
    <Serializable, Marshalling>
    <SerializedIn("Cross domain Marshalling", Common.Attributes.Method.Send)>
    Friend Class DeleteCorruptedNamesCleanAction : Implements ICleanAction

        ''' <summary>
        ''' Matched as a substring of the formula text, so a formula with one broken reference among
        ''' valid ones also qualifies.
        ''' </summary>
        Private Const InvalidReference = "#REF!"
        Private Const UnavailableReference = "#N/A"
        Private Const FactSetUrl = "creator=factset"
        ''' <summary>
        ''' Matches an underscore followed anywhere later by the audit-link suffix, as an
        ''' alternative to the URL fragment above.
        ''' </summary>
        Private ReadOnly _factSet As New Regex("_.*__FDSAUDITLINK")
        Private Const CapitalIQ As String = "IQ_"

        Public ReadOnly Property Name As String = "DeleteCorruptedNamesCleanAction"
        Public ReadOnly Property Description As String
        Public ReadOnly Property Failure As String

        Protected ReadOnly Property IsCellByCell As Boolean = False

        ''' <summary>
        ''' Counts accumulate on this instance; nothing here resets them between Clean calls.
        ''' </summary>
        Public Property Report As New CleanReport Implements ICleanAction.Report
        Private ReadOnly _cleanInvalidNames As Boolean
        Private ReadOnly _cleanFullyInvalidNames As Boolean
        Private ReadOnly _cleanUnavailableNames As Boolean
        Private ReadOnly _cleanFactSetNames As Boolean
        Private ReadOnly _cleanCapitalIQNames As Boolean

        Public Sub New(messages As CleanActionMessages, cleanInvalidNames As Boolean, cleanFullyInvalidNames As Boolean,
                       cleanUnavailableNames As Boolean, cleanFactSetNames As Boolean, cleanCapitalIQNames As Boolean)
            Description = messages.DeleteNamesAction
            Failure = messages.NameDeletionFailure
            _cleanInvalidNames = cleanInvalidNames
            _cleanFullyInvalidNames = cleanFullyInvalidNames
            _cleanUnavailableNames = cleanUnavailableNames
            _cleanFactSetNames = cleanFactSetNames
            _cleanCapitalIQNames = cleanCapitalIQNames
        End Sub

        Public Function Clean(spreadsheetDocumentWrapper As SpreadsheetDocumentCleanWrapper) As CleanReport _
            Implements ICleanAction.Clean


            Dim spreadsheetDocument As SpreadsheetDocument = spreadsheetDocumentWrapper.SpreadsheetDocument
            Dim namesCollection = spreadsheetDocument.WorkbookPart.Workbook.DefinedNames

            ' A workbook without a DefinedNames element has nothing to remove, so the empty report
            ' is returned unchanged.
            If namesCollection Is Nothing Then
                Return Report
            End If


            For Each definedName In GetNamesToDelete(namesCollection)
                ' On cancellation, names already removed stay deleted and the partial counts are
                ' returned.
                If spreadsheetDocumentWrapper.HasBeenCanceled Then
                    Exit For
                End If

                Try
                    definedName.Remove()
                    Report.Success += 1
                Catch ex As Exception
                    ' A name without a Name attribute is logged as unnamed.
                    Dim nameValue = If(definedName.Name.Value, "unnamed")
                    Log.Error($"Could not delete {nameValue}", ex)
                    Report.Failed += 1
                End Try

            Next

            Return Report

        End Function

        Private Function GetNamesToDelete(names As DefinedNames) As List(Of DefinedName)

            ' ToList takes a snapshot so that removing names in the Clean loop does not alter the
            ' sequence being enumerated.
            Return names.Cast(Of DefinedName).Where(AddressOf ShoudBeDeleted).ToList()

        End Function

        Private Function ShoudBeDeleted(definedName As DefinedName) As Boolean

            Dim text = definedName.InnerXml
            ' The first rule already covers text equal to #REF!, so the exact-match rule only
            ' matters when substring matching is off: "Sheet1!#REF!" is caught by the first rule
            ' but not the second. The last rule matches IQ_ anywhere in the text, not only as a
            ' prefix.
            Return (_cleanInvalidNames AndAlso text.Contains(InvalidReference)) OrElse
                   (_cleanFullyInvalidNames AndAlso text = InvalidReference) OrElse
                   (_cleanUnavailableNames AndAlso text.Contains(UnavailableReference)) OrElse
                   (_cleanFactSetNames AndAlso (text.Contains(FactSetUrl) OrElse _factSet.IsMatch(text))) OrElse
                   (_cleanCapitalIQNames AndAlso text.Contains(CapitalIQ))

        End Function

    End Class

End Namespace
