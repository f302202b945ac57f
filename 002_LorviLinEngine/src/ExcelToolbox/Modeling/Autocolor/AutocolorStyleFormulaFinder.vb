' Sorts the formula in one cell into an autocolor style: plug, direct link, or general formula.
' Each of these can be split further into off-sheet and off-book variants, depending on the
' settings flags. The constructor builds a FormulaAnalysis that supplies the precedents, the local
' formula text and the link flags. It also keeps the formula's worksheet so precedent sheets and
' workbooks can be compared with it. GetStyle picks the category, and a shared helper then chooses
' the variant from the kind of reference found.
Imports LorviLin.Engine.Tools.Excel.FormulaAnalysis
Imports System.Text.RegularExpressions
Imports Fn = Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Modeling.Autocolor
    Public Class AutocolorStyleFormulaFinder
        Private ReadOnly AutocolorSettings As AutocolorSettings
        Private Property FormulaAnalysis As FormulaAnalysis
        Private ReadOnly _formulaWorksheet As Fn.Worksheet

        Friend Sub New(ByVal singleCellWithFormula As Fn.Range,
                       ByVal settings As AutocolorSettings)
            ' One of the major challenge is to find the style of a formula
            ' We will build a class aimed at identifying this style

            FormulaAnalysis = New FormulaAnalysis(singleCellWithFormula)
            _formulaWorksheet = singleCellWithFormula.Worksheet
            AutocolorSettings = settings
        End Sub


        ''' <summary>
        ''' The plug test runs first, so a formula that passes both the plug and the direct-link
        ''' tests is styled as a plug. Neither test can pass unless its specific setting is enabled.
        ''' A formula with no precedents gets None.
        ''' </summary>
        Friend Function GetStyle() As AutocolorStyleEnum
            If IsPlug() Then
                Return GetPlugStyle()
            ElseIf IsDirectLink() Then
                Return GetLinkStyle()
            ElseIf FormulaAnalysis.Precedents.Any() Then
                Return GetFormulaStyle()
            Else
                Return AutocolorStyleEnum.None
            End If
        End Function

        Private Function GetFormulaStyle() As AutocolorStyleEnum
            Return GetStyle(AutocolorSettings.specificFormulaOffSheet, AutocolorSettings.specificFormulaOffBook, AutocolorStyleEnum.FormulaOffBook, AutocolorStyleEnum.FormulaOffSheet, AutocolorStyleEnum.Formula)
        End Function
        Private Function GetLinkStyle() As AutocolorStyleEnum
            Return GetStyle(AutocolorSettings.specificFormulaLinkOffSheet, AutocolorSettings.specificFormulaLinkOffBook, AutocolorStyleEnum.FormulaLinkOffBook, AutocolorStyleEnum.FormulaLinkOffSheet, AutocolorStyleEnum.FormulaLink)
        End Function
        Private Function GetPlugStyle() As AutocolorStyleEnum
            Return GetStyle(AutocolorSettings.specificFormulaPlugOffSheet, AutocolorSettings.specificFormulaPlugOffBook, AutocolorStyleEnum.FormulaPlugOffBook, AutocolorStyleEnum.FormulaPlugOffSheet, AutocolorStyleEnum.FormulaPlug)
        End Function

        ''' <summary>
        ''' The reference type is only worked out when one of the split flags is on. Off-book wins
        ''' when its flag is set. Otherwise any off-sheet or off-book reference falls to the
        ''' off-sheet style. For example, with specificOffBook false, specificOffSheet true and an
        ''' Offbook reference, the result is offSheetSetting.
        ''' </summary>
        Private Function GetStyle(ByVal specificOffSheet As Boolean, ByVal specificOffBook As Boolean, ByVal offBookSetting As AutocolorStyleEnum, ByVal offSheetSetting As AutocolorStyleEnum, ByVal regularSetting As AutocolorStyleEnum) As AutocolorStyleEnum
            Dim offSheetReference As ExternalReferenceType

            If specificOffSheet OrElse specificOffBook Then
                offSheetReference = GetOffSheetReferenceType()
                If offSheetReference = ExternalReferenceType.Offbook AndAlso specificOffBook Then
                    Return offBookSetting
                ElseIf offSheetReference <> ExternalReferenceType.None AndAlso specificOffSheet Then
                    Return offSheetSetting
                End If
            End If
            Return regularSetting
        End Function

        Private Function IsDirectLink() As Boolean
            Return AutocolorSettings.specificFormulaLink AndAlso FormulaAnalysis.IsADirectLink
        End Function

        Private Function IsPlug() As Boolean
            Return AutocolorSettings.specificFormulaPlug AndAlso IsAPlug()
        End Function

        Private Function GetOffSheetReferenceType() As ExternalReferenceType
            ' An external link settles the answer as off-book without walking the precedents.
            If FormulaAnalysis.HasExternalLink Then
                Return ExternalReferenceType.Offbook
            End If

            ' check to see if off sheet
            Dim offsheet = False
            For Each precedent As Precedent In FormulaAnalysis.Precedents
                Dim precedentRange = precedent.Range

                ' Precedents with no resolvable range are skipped, so they never affect the
                ' result.
                If precedentRange Is Nothing Then Continue For

                Dim precedentWorksheet As Fn.Worksheet = precedentRange.Worksheet
                Dim precedentWorkbook As Fn.Workbook = precedentWorksheet.Parent

                Dim formulaWorkbook As Fn.Workbook = _formulaWorksheet.Parent
                ' Workbooks and sheets are compared by name. The first precedent in another
                ' workbook returns at once. Off-sheet is only recorded here, so a later off-book
                ' precedent can still win.
                If precedentWorkbook.Name <> formulaWorkbook.Name Then
                    Return ExternalReferenceType.Offbook
                ElseIf precedentWorksheet.Name <> _formulaWorksheet.Name Then
                    offsheet = True
                End If
            Next

            If offsheet Then
                Return ExternalReferenceType.Offsheet
            End If
            Return ExternalReferenceType.None
        End Function

        Private Function IsAPlug() As Boolean
            If FormulaAnalysis.Precedents.Any() = False Then
                Return False
            Else
                ' Reference text is stripped first because references such as A1 contain digits
                ' themselves. For example, "=A1*1.05" becomes "=*1.05", which holds a number, so
                ' it is a plug. "=SUM(A1:A3)" becomes "=SUM()", which is not.
                Dim trimmedFormula As String = RemoveMatchesFromFormula(FormulaAnalysis.FormulaLocal, FormulaAnalysis.Precedents)
                Return ContainsNumber(trimmedFormula)
            End If
        End Function
        ''' <summary>
        ''' Each removal shortens the string, so extraLength shifts later positions back by the
        ''' characters already removed. This only holds when precedents come in ascending position
        ''' order and do not overlap. Example: "=A1+B2*3", with A1 at 1 and B2 at 4, gives "=+B2*3",
        ''' then B2 at 4-2=2, giving "=+*3".
        ''' </summary>
        Public Shared Function RemoveMatchesFromFormula(ByVal formula As String, ByVal precedents As IEnumerable(Of FormulaPart)) As String
            Dim trimmedFormula = formula
            Dim extraLength = 0
            For Each precedent As FormulaPart In precedents
                Dim matchTextLength = precedent.TextInFormula
                Dim positionInTrimmedFormula = precedent.PositionInFomula - extraLength
                trimmedFormula = trimmedFormula.Remove(positionInTrimmedFormula, matchTextLength.Length)
                extraLength += matchTextLength.Length
            Next

            Return trimmedFormula
        End Function

        Private Shared Function ContainsNumber(ByVal trimmedFormula As String) As Boolean
            ' A digit run only counts when it is not preceded by a word character and not followed
            ' by a word character or "(". This excludes digits inside names. The spaces in the
            ' pattern are ignored because of IgnorePatternWhitespace.
            Return Regex.IsMatch(trimmedFormula, "(?<!\w) \d+ (?![\w\(])", RegexOptions.IgnorePatternWhitespace)
        End Function
    End Class
End Namespace
