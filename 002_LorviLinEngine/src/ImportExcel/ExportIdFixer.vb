' Strips malformed fragments from export identifiers and links with .NET regular expressions, and
' builds and parses the names of hidden-state ranges in Excel. ExportIdFixer removes every
' export-start token and every "_json{...}" block from a uid2. For a link it first drops a second
' export start that follows "__", then moves a "_json{...}" block behind the "_" plus four digits
' tail it precedes, and records a stat when the link changed. HiddenRangeIdentifier composes
' "'sheet'!" + base + uid + "_" + guid, and splits such a name back into uid and guid.
Imports System.Text.RegularExpressions
Imports Excel = Microsoft.Office.Interop.Excel
Imports LorviLin.Common
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Stats

Namespace ImportExcel
    Public Class ExportIdFixer
        'Json : we embed a regex for balancing started {}
        Private Const ExportStartPattern As String = "EXPORT31_\d_\d+\.\d+_\d+\.\d+"
        ''' <summary>
        ''' Balancing groups: each inner "{" pushes a "brace" capture and each "}" pops one, and
        ''' (?(brace)(?!)) fails if any remain, so the match runs to the brace that closes the first
        ''' one. Quoted strings are consumed whole so braces inside them are not counted. The spaces
        ''' and "#" notes only work under IgnorePatternWhitespace.
        ''' </summary>
        Private Const AdditionalDataJsonPattern As String =
                    "
            \{                                  # Opening Brace
                (?:
                    "" (?: \\. | [^""\\] )+ ""  # Do not read strings content
                    | (?<brace> \{ )            # Inner opening brace
                    | [^{}""]
                    | (?<-brace> \} )           # Matching closing brace
                )*
                (?(brace)(?!))                  # braces are balanced
            \}                                  # Closing brace
        "
        ''' <summary>
        ''' Same balanced-brace body behind the literal "_json". Under IgnorePatternWhitespace the
        ''' line break after "_json" is ignored, so the text must read "_json{" with nothing
        ''' between.
        ''' </summary>
        Private Const AdditionalDataPattern As String =
                    "_json
            \{                                  # Opening Brace
                (?:
                    "" (?: \\. | [^""\\] )+ ""  # Do not read strings content
                    | (?<brace> \{ )            # Inner opening brace
                    | [^{}""]
                    | (?<-brace> \} )           # Matching closing brace
                )*
                (?(brace)(?!))                  # braces are balanced
            \}                                  # Closing brace
        "
        ''' <summary>
        ''' An alternation of both patterns, so Replace with "" removes each token and each block
        ''' wherever it occurs.
        ''' </summary>
        Private Shared ReadOnly ErroneousPartsInUid2Regex As New Regex($" {ExportStartPattern} | {AdditionalDataPattern} ", RegexOptions.Compiled Or RegexOptions.IgnorePatternWhitespace) 'search any export start and/or any corrupted additional data
        Private Shared ReadOnly DuplicateExportStartRegex As New Regex($"__{ExportStartPattern}", RegexOptions.Compiled)
        ''' <summary>
        ''' Group 1 is the "_json{...}" block and group 2 is "_" plus four digits and the rest of
        ''' the line. The doubled braces in the interpolated string produce the quantifier {4}.
        ''' </summary>
        Private Shared ReadOnly CorruptedJsonAddtionalDataRegex As New Regex($" ( {AdditionalDataPattern} ) ( _ \d{{4}} .* )  # underscore followed by four digits", RegexOptions.Compiled Or RegexOptions.IgnorePatternWhitespace)

        ''' <summary>
        ''' Example: "ab_json{"k":{"x":1}}cd" becomes "abcd". The nested braces are removed together
        ''' with the outer block.
        ''' </summary>
        Public Shared Function FixUid2(uid2 As String) As String
            Return ErroneousPartsInUid2Regex.Replace(uid2, "")
        End Function

        Public Shared Function FixLinkIfCorrupted(link As String) As String
            Dim fixedLink As String = TryFixLinkIfCorrupted(link)
            If Not String.Equals(fixedLink, link, StringComparison.OrdinalIgnoreCase) Then
                Tracking.StatsTracker.TrackTechnicalStat("LinkFixed")
            End If
            Return fixedLink
        End Function

        ''' <summary>
        ''' The two replacements must run in this order because the reorder checks for "__" on the
        ''' text left after the duplicate start is gone. On any exception the stat carries the
        ''' untouched input, and the link is returned as far as it got.
        ''' </summary>
        Private Shared Function TryFixLinkIfCorrupted(link As String) As String
            Dim raw As String = link
            Try
                link = DuplicateExportStartRegex.Replace(link, "")
                ' Example without "__": "A_json{x}_1234B" gives "A" + "__" + "_1234B" + "_json{x}"
                ' = "A___1234B_json{x}".
                link = CorruptedJsonAddtionalDataRegex.Replace(link, GetReplacerForFullLink(link.Contains("__")))
            Catch ex As Exception
                Tracking.StatsTracker.TrackTechnicalStat($"LinkFixError: {raw}")
            End Try
            Return link
        End Function

        ''' <summary>
        ''' The evaluator swaps the two groups, putting the tail first, and prefixes "__" only when
        ''' the link had none.
        ''' </summary>
        Private Shared Function GetReplacerForFullLink(hasUid2Separator As Boolean) As MatchEvaluator
            Return Function(match As Match)
                       Dim grp1 As Group = match.Groups(1)
                       Dim grp2 As Group = match.Groups(2)
                       Return $"{If(hasUid2Separator, String.Empty, "__")}{grp2}{grp1}"
                   End Function
        End Function
    End Class

    ''' <summary>
    ''' Names look like "'Data'!_LorviLinHiddenStateU1_G2" for sheet Data, export uid U1 and guid
    ''' G2.
    ''' </summary>
    Friend Class HiddenRangeIdentifier
        Private Const HiddenRangeNameBase As String = "_LorviLinHiddenState"
        Private Const HiddenRangeGuidSeparator As Char = "_"c
        Public Const NoHiddenRowNorColumn As String = "NoHiddenRowNorColumn"

        Private Const PostSheetNameSeparator As Char = "!"c

        Private ReadOnly _exportUid As String
        Public ReadOnly HiddenRangeGuid As String


        Friend Sub New(exportUid As String, hiddenRangeGuid As String)
            _exportUid = exportUid
            Me.HiddenRangeGuid = hiddenRangeGuid
        End Sub

        ''' <summary>
        ''' The sheet name is wrapped in quotes here every time, so the caller passes it unquoted.
        ''' </summary>
        Friend Function GetHiddenRangeFullName(worksheetNameFormulaCompatible As String) As String
            Return $"'{worksheetNameFormulaCompatible}'{PostSheetNameSeparator}{HiddenRangeNameBase}{GetHiddenRangeName()}"
        End Function

        Private Function GetHiddenRangeName() As String
            Return $"{_exportUid}{HiddenRangeGuidSeparator}{HiddenRangeGuid}"
        End Function

        ''' <summary>
        ''' Takes the text after the first occurrence of the base and splits it on "_". The uid must
        ''' not contain "_", because segment 0 becomes the uid and segment 1 the guid, and any
        ''' further segments are dropped.
        ''' </summary>
        Friend Shared Function FromName(name As String) As HiddenRangeIdentifier
            If Not IsHiddenRangeIdentifier(name) Then Return Nothing
            Dim segments As String() = name.Substring(name.IndexOf(HiddenRangeNameBase) + HiddenRangeNameBase.Length).Split(HiddenRangeGuidSeparator)
            Return New HiddenRangeIdentifier(segments(0), segments(1))
        End Function

        ''' <summary>
        ''' Case-sensitive containment anywhere in the name, not a prefix test.
        ''' </summary>
        Friend Shared Function IsHiddenRangeIdentifier(name As String) As Boolean
            Return name.Contains(HiddenRangeNameBase)
        End Function

        ''' <summary>
        ''' Parses the name, then compares the sheet, then compares the guid. The uid is not
        ''' compared.
        ''' </summary>
        Friend Shared Function NameMatchesBothHiddenRangeGuidAndWorksheet(name As MsExcel.Name, hiddenRangeGuid As String, worksheet As MsExcel.Worksheet) As Boolean
            Dim fullName As String = name.Name
            Dim hiddenRangeIdentifier As HiddenRangeIdentifier = HiddenRangeIdentifier.FromName(fullName)
            If hiddenRangeIdentifier Is Nothing Then Return False
            If GetSheetNameFromFullName(fullName) <> worksheet.NameFormulaCompatible() Then Return False
            Return hiddenRangeIdentifier.HiddenRangeGuid = hiddenRangeGuid
        End Function

        ''' <summary>
        ''' Keeps the text before the first "!" and removes one pair of surrounding quotes. For
        ''' example "'Data'!_…" gives "Data".
        ''' </summary>
        Private Shared Function GetSheetNameFromFullName(fullName As String) As String
            Dim sheetName As String = fullName.Split(PostSheetNameSeparator).First
            If sheetName.StartsWith("'") AndAlso sheetName.EndsWith("'") Then Return sheetName.Substring(1, sheetName.Length - 2)
            Return sheetName
        End Function
    End Class

End Namespace
