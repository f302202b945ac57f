' Replaces <#Key#> and <#Key,Options#> placeholders in text with values from a field dictionary,
' looking keys up case-insensitively by lowercasing them. Every match goes through MatchEvaluator,
' which applies any options to the found value. Placeholders with no value stay in place and are
' logged, unless they are shape parts or style markers. The finder can also list the field keys
' present in a text. UpdateFromPresentation fills in the slide count for the field whose value is
' the TotalNumberOfSlides sentinel.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.DynamicParts.ShapeParts
Imports Microsoft.Office.Interop.PowerPoint
Imports System.Text.RegularExpressions

Namespace PowerPoint.DynamicParts.TextParts

   Public Class TextPartFinder
      Implements IDynamicPartsFinder

      Private Const FieldKeyGroup As String = "FieldKey"
      Private Const OptionsGroup As String = "Options"
      Private Const RegexOptions As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Compiled

      Public Const TotalNumberOfSlides As String = "TotalNumberOfSlides"

      ''' <summary>
      ''' Key and options are matched lazily, so '&lt;#Date,x#&gt;' gives key 'Date' and options
      ''' 'x'; without a comma the Options group is empty.
      ''' </summary>
      Private Shared ReadOnly TextPartOnlyPattern As String = $"<#(?<{FieldKeyGroup}>.+?)(,(?<{OptionsGroup}>.+?))?#>"

      Friend Shared ReadOnly TextPartOnlyRegex As New Regex(pattern:=TextPartOnlyPattern, options:=RegexOptions)

      ''' <summary>
      ''' The trailing '.*' consumes the rest of the line after the first placeholder, so any later
      ''' placeholder on that line is swallowed along with it.
      ''' </summary>
      Private Shared ReadOnly TextPartAndTrailingTextRegex As New Regex(pattern:=$"{TextPartOnlyPattern}.*", options:=RegexOptions)

      Private ReadOnly _textByField As New Dictionary(Of String, String)

      ''' <summary>
      ''' Keys are lowercased on insert, so two keys that differ only in case make Add throw an
      ''' ArgumentException.
      ''' </summary>
      Public Sub New(textByField As Dictionary(Of String, String))
         For Each kvp In textByField
            _textByField.Add(kvp.Key.ToLower(), kvp.Value)
         Next
      End Sub

      Public Function Replace(text As String,
                              removeTrailingText As Boolean) As String
         ' With a known key, '<#Name#> extra' becomes just the value. With an unknown key, the
         ' whole match, trailing text included, is returned unchanged.
         If removeTrailingText Then
            Return TextPartAndTrailingTextRegex.Replace(text, AddressOf MatchEvaluator)
         End If

         Return TextPartOnlyRegex.Replace(text, AddressOf MatchEvaluator)
      End Function

      Public Sub UpdateFromPresentation(presentation As Presentation)
         ' FirstOrDefault yields a default pair with a Nothing key when no value equals the
         ' sentinel, and the IsNullOrEmpty check catches that. Once the sentinel is overwritten
         ' with the count, later calls find nothing to change.
         Dim totalNumberOfSlidesKey = _textByField.FirstOrDefault(Function(kvp) kvp.Value = TotalNumberOfSlides).Key

         If Not String.IsNullOrEmpty(totalNumberOfSlidesKey) Then
            _textByField(totalNumberOfSlidesKey) = $"{(presentation.Slides.Count)}"
         End If
      End Sub

      Private Function MatchEvaluator(match As Match) As String
         ' Lowercased to match the keys stored by the constructor.
         Dim textField = match.Groups(FieldKeyGroup).Value.ToLower()
         If _textByField.ContainsKey(textField) Then
            Dim options = GetOptions(match)
            Return options.ApplyOnText(_textByField(textField))
         End If

         If Not ShapeParts.ShapePartBuilder.IsShapePart(match.Value) AndAlso Not ParagraphFormatter.IsStylePart(match.Value) Then

            Log.Error($"Template Wizard: no corresponding text found for text part {textField}", Nothing)
         End If
         Return match.Value ' We do not remove the text part
      End Function

      Private Shared Function GetOptions(match As Match) As TextPartOptions
         ' Without options, the group value is an empty string, and it is passed to
         ' FromOptionsString as it is.
         Dim optionsString = match.Groups(OptionsGroup).Value
         Dim options = TextPartOptions.FromOptionsString(optionsString)
         Return options
      End Function

      ''' <summary>
      ''' Keys keep their original casing. Shape parts are excluded, but style markers are returned
      ''' like any other key.
      ''' </summary>
      Public Function GetDynamicParts(text As String) As List(Of String) Implements IDynamicPartsFinder.GetDynamicParts
         Dim result As New List(Of String)

         For Each match As Match In TextPartOnlyRegex.Matches(text)
            If Not ShapeParts.ShapePartBuilder.IsShapePart(match.Value) Then
               Dim fieldKey = match.Groups(FieldKeyGroup).Value
               result.Add(fieldKey)
            End If
         Next
         Return result
      End Function

      ''' <summary>
      ''' Stops at the first placeholder that is not a shape part and whose options contain the
      ''' markdown option.
      ''' </summary>
      Public Shared Function ContainsTextPartWithMarkdownOption(text As String) As Boolean
         For Each match As Match In TextPartOnlyRegex.Matches(text)
            If ShapeParts.ShapePartBuilder.IsShapePart(match.Value) Then
               Continue For
            End If

            Dim options = GetOptions(match)
            If options.ContainsMarkDownOption() Then
               Return True
            End If
         Next
         Return False
      End Function

   End Class

End Namespace
