' Recognises shape-part tags of the form <#ShapePart=key,options#> in shape text and turns them
' into ShapePart objects. The regex captures the field key and an optional options string.
' ShapePartOptionsDTO parses that string into alignment and fit settings, keeping the defaults for
' anything missing or invalid.
Imports System.Text.RegularExpressions
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.DynamicParts.ShapeParts
    Public Class ShapePartBuilder : Implements IDynamicPartsFinder
        Private Const FieldKeyGroup As String = "FieldKey"
        Private Const OptionsGroup As String = "Options"
        ''' <summary>
        ''' ExplicitCapture keeps only the named groups, Singleline lets a tag span line breaks, and
        ''' IgnoreCase accepts any case of the keyword.
        ''' </summary>
        Private Const RegexOptions As RegexOptions = Global.System.Text.RegularExpressions.RegexOptions.IgnoreCase Or Global.System.Text.RegularExpressions.RegexOptions.ExplicitCapture Or Global.System.Text.RegularExpressions.RegexOptions.Singleline

        ''' <summary>
        ''' Both groups are lazy, so the key stops at the first comma or #&gt;. In
        ''' "&lt;#ShapePart=Logo,align:Center,fit:Width#&gt;" the key is "Logo" and the options are
        ''' "align:Center,fit:Width". Without a comma, the options group is empty.
        ''' </summary>
        Private Shared ReadOnly Property ShapePartRegex As New Regex($"<#ShapePart=(?<{FieldKeyGroup}>.+?)(,(?<{OptionsGroup}>.+?))?#>", RegexOptions)

        Public Shared Function IsShapePart(ByVal shapeText As String) As Boolean
            Return ShapePartRegex.IsMatch(shapeText)
        End Function

        Public Shared Function TryBuildShapePart(ByVal shape As Microsoft.Office.Interop.PowerPoint.Shape) As ShapePart
            ' Only the first tag in the shape's text is used.
            Dim match = ShapePartRegex.Match(shape.Text())
            If match.Success Then
                Dim fieldKey = match.Groups(FieldKeyGroup).Value
                Dim options = ShapePartOptionsDTO.FromString(match.Groups(OptionsGroup).Value)
                Return New ShapePart(fieldKey, shape, options, New ImageTool())
            End If

            Return Nothing
        End Function
        ''' <summary>
        ''' Returns at most one key, from the first tag, or an empty list when no tag matches.
        ''' </summary>
        Public Function GetDynamicParts(ByVal text As String) As List(Of String) Implements IDynamicPartsFinder.GetDynamicParts
            Dim match = ShapePartRegex.Match(text)
            If Not match.Success Then Return New List(Of String)()

            Return New List(Of String) From {match.Groups(FieldKeyGroup).Value}
        End Function
    End Class

    <Serializable()>
    <SerializedInAttribute("ShapePartBuilder", Method.FromBeginning, "")>
    Public Class ShapePartOptionsDTO
        Private Const OptionsSeparator As Char = ","c
        Private Const KeyValueSeparator As Char = ":"c

        Public ReadOnly Property Align As ShapeAlignements
        Public ReadOnly Property Fit As ShapeFits

        ''' <summary>
        ''' With no arguments this gives the defaults, TopLeft and Both, which FromString starts
        ''' from.
        ''' </summary>
        Public Sub New(Optional ByVal align As ShapeAlignements = ShapeAlignements.TopLeft, Optional ByVal fit As ShapeFits = ShapeFits.Both)
            Me.Align = align
            Me.Fit = fit
        End Sub

        Public Shared Function FromString(ByVal optionsString As String) As ShapePartOptionsDTO
            Dim result = New ShapePartOptionsDTO()
            If String.IsNullOrEmpty(optionsString) Then Return result

            ' For example, "align: Center, fit:Width" splits into two options, and each key and
            ' value is trimmed, with the key lower-cased. A piece without exactly one colon is
            ' logged and skipped.
            Dim content = optionsString.Split(OptionsSeparator)

            For Each option_ In content
                Dim parts = option_.Split(KeyValueSeparator)
                If parts.Count <> 2 Then
                    Log.[Error]($"Template Wizard: Error while parsing shape part options """"""{option_}""""""")
                    Continue For
                End If

                Dim key = parts(0).Trim().ToLower()
                Dim value = parts(1).Trim()

                result.SetValueIfValid(key, value)
            Next

            Return result
        End Function

        Private Sub SetValueIfValid(ByVal key As String, ByVal rawValue As String)
            Select Case key
                Case NameOf(Align).ToLower()
                    ' Writes the backing field because the property is ReadOnly, passing the
                    ' trimmed raw value to SetEnumValueIfValid.
                    _Align.SetEnumValueIfValid(rawValue)
                Case NameOf(Fit).ToLower()
                    _Fit.SetEnumValueIfValid(rawValue)
                ' Unknown keys are logged and ignored, leaving the other options in effect.
                Case Else
                    Log.[Error]($"Template Wizard: Unknown option {key}")
            End Select
        End Sub
    End Class
End Namespace
