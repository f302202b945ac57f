' Flags spacing mistakes around punctuation in a shape's text. French rules apply when the first
' character is proofed as French, and English rules apply otherwise. Check makes five regex
' passes, each paired with the fix wanted before and after the mark, and AddWarnings turns each
' named capture into a TextLocation. Colons and question marks that look like part of a time or a
' path are skipped. Warnings go into the per-call list, which is sorted by position, and into the
' inherited WarningList.
Imports System.Text.RegularExpressions
Imports LorviLin.Common
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Checkers
Friend Class PunctuationSpaceChecker
    Inherits TextChecker
    Implements IChecker(Of IShapeLocation)

    Const RegexOptions As RegexOptions = Text.RegularExpressions.RegexOptions.Compiled Or Text.RegularExpressions.RegexOptions.Singleline Or Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.ExplicitCapture
    Const CaptureName = "PunctuationSpace"
    Const EnglishNoSpaceBeforePunctuation = "\.\,\!\?\:\;"
    Const EnglishNoSpaceBeforePunctuationExceptFullStopAndComma = "\!\?\:\;"
    Const FrenchNoSpaceBeforePunctuation = "\.\,"
    Const FrenchSpaceBeforeNotAfter = "\!\?\:\;"
    Shared ReadOnly Spaces As String = " " & ChrW(&HA0) & vbTab
    Shared ReadOnly SpacesAndLineEnd As String = Spaces & vbCr & vbLf & vbVerticalTab
    Shared ReadOnly OneOrMoreSpaces As String = $"[{Spaces}]+"
    Shared ReadOnly NotSpace As String = $"^{Spaces}"

    Public Sub New()
        _Name = "PunctuationSpaceChecker"
    End Sub

    Public ReadOnly Property Name As String Implements IChecker(Of IShapeLocation).Name
    ''' <summary>
    ''' Set by Check before its AddWarnings calls, and read when each warning is built.
    ''' </summary>
    Private _proofingLanguage As SupportedProofingLanguage

    ''' <summary>
    ''' Matches spaces, then '.' or ',', then more spaces or the end of the text. In "mot , suite"
    ''' the capture is " ," with the spaces included, and only removal in front is asked.
    ''' </summary>
    Private Shared ReadOnly Property ShouldOnlyRemoveSpaceBeforeRegexFrench As Regex = New Regex($"(?<{CaptureName}>{OneOrMoreSpaces}[{FrenchNoSpaceBeforePunctuation}])({OneOrMoreSpaces}|$)", RegexOptions)

    Private Shared ReadOnly Property ShouldOnlyRemoveSpaceBeforeRegexEnglish As Regex = New Regex($"(?<{CaptureName}>{OneOrMoreSpaces}[{EnglishNoSpaceBeforePunctuation}])({OneOrMoreSpaces}|$)", RegexOptions)

    ''' <summary>
    ''' Here a non-space follows and is consumed but not captured: "mot ,suite" captures " ," and
    ''' asks for removal before plus a space after.
    ''' </summary>
    Private Shared ReadOnly Property ShouldRemoveSpaceBeforeAndAddAfterRegexFrench As Regex = New Regex($"(?<{CaptureName}>{OneOrMoreSpaces}[{FrenchNoSpaceBeforePunctuation}])[{NotSpace}]", RegexOptions)

    Private Shared ReadOnly Property ShouldRemoveSpaceBeforeAndAddAfterRegexEnglish As Regex = New Regex($"(?<{CaptureName}>{OneOrMoreSpaces}[{EnglishNoSpaceBeforePunctuation}])[{NotSpace}]", RegexOptions)

    ''' <summary>
    ''' "Bonjour!" captures "!": there is text right before the mark, and only spacing, a line end
    ''' or the end of the text after it.
    ''' </summary>
    Private Shared ReadOnly Property ShouldOnlyAddUnBreakingSpaceBeforeRegexFrench As Regex = New Regex($"[{NotSpace}](?<{CaptureName}>[{FrenchSpaceBeforeNotAfter}])(?![^{SpacesAndLineEnd}])", RegexOptions)

    ''' <summary>
    ''' Nothing for English. GetCaptures turns a missing pattern into an empty list, so its
    ''' AddWarnings call adds nothing.
    ''' </summary>
    Private Shared ReadOnly Property ShouldOnlyAddUnBreakingSpaceBeforeRegexEnglish As Regex = nothing

    ''' <summary>
    ''' "Quoi ?Oui" captures "?". Any of the three spacing characters in front satisfies it, so only
    ''' a space after is requested.
    ''' </summary>
    Private Shared ReadOnly Property ShouldOnlyAddSpaceAfterRegexFrench As Regex = New Regex($"[{Spaces}](?<{CaptureName}>[{FrenchSpaceBeforeNotAfter}])(?=[^{SpacesAndLineEnd}])", RegexOptions)

    ''' <summary>
    ''' "Hi!there" captures "!". Full stop and comma are left out, so "3.5" is not flagged. "10:30"
    ''' matches and is then dropped by WarningIsTimeFormat.
    ''' </summary>
    Private Shared ReadOnly Property ShouldOnlyAddSpaceAfterRegexEnglish As Regex = New Regex($"(?<![{Spaces}])(?<{CaptureName}>[{EnglishNoSpaceBeforePunctuationExceptFullStopAndComma}])(?=[^{SpacesAndLineEnd}])", RegexOptions)

    Private Shared ReadOnly Property ShoulyAddNonBreakingSpaceBeforeAndSpaceAfterRegexFrench As Regex = New Regex($"(?<![{Spaces}])(?<{CaptureName}>[{FrenchSpaceBeforeNotAfter}])(?=[^{SpacesAndLineEnd}])", RegexOptions)

    Private Shared ReadOnly Property ShouldOnlyAddNonBreakingSpaceBeforeAndSpaceAfterRegexEnglish As Regex = nothing

    Public Function Check(shape As IShapeLocation) _
            As IEnumerable(Of Warnings.IWarning(Of ILocation)) _
            Implements IChecker(Of IShapeLocation).Check
        Dim warnings = New List(Of Warnings.IWarning(Of ITextLocation))
        Dim textRange = shape.Shape.TextRange
        Dim text = textRange?.Text
        If text Is nothing Then Return warnings

        ' One language is applied to the whole shape, read from its first character.
        Dim proofingLanguage = textRange.ProofingLanguageOfFirstCharater
        _proofingLanguage = proofingLanguage
        If proofingLanguage = SupportedProofingLanguage.French Then
            AddWarnings(warnings, text, ShouldOnlyRemoveSpaceBeforeRegexFrench, shape, Fixers.PunctuationSpaceFixerOption.RemoveSpaces)
            AddWarnings(warnings, text, ShouldRemoveSpaceBeforeAndAddAfterRegexFrench, shape, Fixers.PunctuationSpaceFixerOption.RemoveSpaces, Fixers.PunctuationSpaceFixerOption.AddStandardSpace)
            AddWarnings(warnings, text, ShouldOnlyAddUnBreakingSpaceBeforeRegexFrench, shape, Fixers.PunctuationSpaceFixerOption.AddNonBreakingSpace)
            AddWarnings(warnings, text, ShouldOnlyAddSpaceAfterRegexFrench, shape, after:=Fixers.PunctuationSpaceFixerOption.AddStandardSpace)
            AddWarnings(warnings, text, ShoulyAddNonBreakingSpaceBeforeAndSpaceAfterRegexFrench, shape, Fixers.PunctuationSpaceFixerOption.AddNonBreakingSpace, Fixers.PunctuationSpaceFixerOption.AddStandardSpace)
        Else
            AddWarnings(warnings, text, ShouldOnlyRemoveSpaceBeforeRegexEnglish, shape, Fixers.PunctuationSpaceFixerOption.RemoveSpaces)
            AddWarnings(warnings, text, ShouldRemoveSpaceBeforeAndAddAfterRegexEnglish, shape, Fixers.PunctuationSpaceFixerOption.RemoveSpaces, Fixers.PunctuationSpaceFixerOption.AddStandardSpace)
            AddWarnings(warnings, text, ShouldOnlyAddUnBreakingSpaceBeforeRegexEnglish, shape, Fixers.PunctuationSpaceFixerOption.AddNonBreakingSpace)
            AddWarnings(warnings, text, ShouldOnlyAddSpaceAfterRegexEnglish, shape, after:=Fixers.PunctuationSpaceFixerOption.AddStandardSpace)
            AddWarnings(warnings, text, ShouldOnlyAddNonBreakingSpaceBeforeAndSpaceAfterRegexEnglish, shape, Fixers.PunctuationSpaceFixerOption.AddNonBreakingSpace, Fixers.PunctuationSpaceFixerOption.AddStandardSpace)
        End If

        ' Warnings arrive grouped by pattern, so they are re-sorted by start index into text
        ' order.
        warnings = warnings.OrderBy(Function(w) w.Location.StartIndexInShapeText0Based).ToList()
        Return warnings
    End Function

    Private Sub AddWarnings(warnings As List(Of Warnings.IWarning(Of ITextLocation)),
                            text As String,
                            regex As Regex,
                            shape As IShapeLocation,
                            Optional before As Fixers.PunctuationSpaceFixerOption = Fixers.PunctuationSpaceFixerOption.DoNothing,
                            Optional after As Fixers.PunctuationSpaceFixerOption = Fixers.PunctuationSpaceFixerOption.DoNothing)

        For Each capture In GetCaptures(regex, text)
            Dim textLocation = New TextLocation(shape, capture.Index, capture.Length)
            If IsCaseExcluded(textLocation) Then
                Continue For
            End If
            ' WarningList is handed to the warning and also appended to, so unlike the local list
            ' it accumulates across Check calls on this instance.
            Dim warning = New Warnings.PunctuationSpaceWarning(textLocation, _proofingLanguage, WarningList, before, after)
            warnings.Add(warning)
            WarningList.Add(warning)
        Next
    End Sub

    Private Shared Function IsCaseExcluded(textLocation As ITextLocation) As Boolean
        Dim location As Integer = textLocation.StartIndexInShapeText0Based + textLocation.Text.IndexOf(textLocation.Text)
        Dim txt As String = textLocation.ParentTextRange.Text

        ' Only captures that are exactly ":" or "?" can be excluded. Captures from the removal
        ' patterns include leading spaces and never reach these tests.
        Select Case textLocation.Text
            Case ":"
                Return WarningIsColonInUri(txt, location) OrElse WarningIsTimeFormat(txt, location)
            Case "?"
                Return WarningIsQuestionMarkInUri(txt, location)
            Case Else
                Return False
        End Select
    End Function

    Private Shared Function WarningIsTimeFormat(allText As String, colonIndex As Integer) _
        As Boolean
        ' For "10:30" the colon is at index 2, and "0" and "3" are both numeric, so it is
        ' excluded. A colon at either end of the text is not.
        If colonIndex < 1 OrElse allText.Length <= colonIndex + 1 Then Return False
        Return IsNumeric(allText.Substring(colonIndex - 1, 1)) AndAlso IsNumeric(allText.Substring(colonIndex + 1, 1))
    End Function

    Private Shared Function WarningIsColonInUri(allText As String,
                                                colonIndex As Integer) _
        As Boolean
        Dim res As Boolean = allText.Length > colonIndex + 1 AndAlso (allText.Substring(colonIndex + 1, 1) = "/" OrElse allText.Substring(colonIndex + 1, 1) = "\")
        Return res
    End Function

    Private Shared Function WarningIsQuestionMarkInUri(allText As String,
                                                       QuestionMarkIndex As Integer) As Boolean
        Dim res As Boolean = QuestionMarkIndex >= 1 AndAlso (allText.Substring(QuestionMarkIndex - 1, 1) = "/" OrElse allText.Substring(QuestionMarkIndex - 1, 1) = "\")
        If res Then
            Return True
        End If

        ' pour chercher dans "folder-file?a=b.autreextension\"
        Return allText.Contains(".") AndAlso allText.Contains("=") AndAlso (allText.Contains("\") OrElse allText.Contains("/"))
    End Function

    Private Shared Function GetCaptures(regex As Regex, text As String) _
        As IEnumerable(Of Capture)
        If regex Is nothing Then Return New List(Of Capture)
        ' The named group is not optional, so every match carries exactly one capture and
        ' Captures(0) exists.
        Return regex.Matches(text).Cast(Of Match)().Select(Function(m) m.Groups(CaptureName).Captures(0))
    End Function
End Class
End Namespace
