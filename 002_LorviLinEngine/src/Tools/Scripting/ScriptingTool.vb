Imports System.Text.RegularExpressions

Namespace Tools.Scripting
    ''' <summary>
    ''' Resolves the text variables of a script, such as "&lt;%SectionName%&gt;", from Rules: the
    ''' keys come from the script (InitializeScriptKeysFromText), the caller writes their values,
    ''' and Replace gives the text with each known variable replaced. Keys match ignoring case.
    ''' </summary>
    Public Class ScriptingTool

        Public Shared ReadOnly TextVariableRegex As New Regex("<%[^%<>]+%>")

        Public ReadOnly Property Rules As New ScriptingRules
        Public ReadOnly Property ZeroBeforeSecNum As Boolean

        Public Sub New(zeroBeforeSecNum As Boolean)
            Me.ZeroBeforeSecNum = zeroBeforeSecNum
        End Sub

        ''' <summary>
        ''' Replaces the keys by the variables found in the text, each once, with empty values.
        ''' </summary>
        Public Sub InitializeScriptKeysFromText(text As String)
            Rules.Clear()
            If String.IsNullOrEmpty(text) Then Return
            For Each variable As Match In TextVariableRegex.Matches(text)
                If FindKey(variable.Value) Is Nothing Then Rules.Add(variable.Value, "")
            Next
        End Sub

        ''' <summary>
        ''' Variables without a rule stay as written.
        ''' </summary>
        Public Function Replace(text As String) As String
            If String.IsNullOrEmpty(text) Then Return text
            Return TextVariableRegex.Replace(text,
                                             Function(variable As Match)
                                                 Dim key = FindKey(variable.Value)
                                                 Return If(key Is Nothing, variable.Value, Rules(key))
                                             End Function)
        End Function

        Private Function FindKey(variable As String) As String
            Return Rules.Keys.FirstOrDefault(Function(k) String.Equals(k, variable, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' "SectionName" gives "&lt;%SectionName%&gt;".
        ''' </summary>
        Public Shared Function ItemNameToKey(itemName As String) As String
            Return "<%" & itemName & "%>"
        End Function

        ''' <summary>
        ''' "&lt;%SectionName%&gt;" gives "SectionName"; a text that is no key is returned as is.
        ''' </summary>
        Public Shared Function KeyToItemName(key As String) As String
            If key IsNot Nothing AndAlso key.StartsWith("<%") AndAlso key.EndsWith("%>") AndAlso key.Length >= 4 Then
                Return key.Substring(2, key.Length - 4)
            End If
            Return key
        End Function
    End Class
End Namespace
