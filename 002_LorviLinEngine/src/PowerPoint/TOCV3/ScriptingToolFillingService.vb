' Fills a scripting tool's text variables for one table-of-contents item, setting each rule value
' from the item's parent section and subsection. Keys are matched case-insensitively against fixed
' placeholders, and an unknown key is only logged, keeping its old value. Separator placeholders
' (space, dot, dash) resolve to text only when the number or subsection they separate exists. This
' lets a template like "<%SectionNum%><%DotIfSecNum%>" collapse to nothing for an unnumbered item.
Imports LorviLin.Common
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Scripting

Namespace PowerPoint.TOCV3
Public Class ScriptingToolFillingService
    Public Shared Sub FillScriptingTool(ByRef scriptingTool As ScriptingTool, it As SlideAsTocItem)
        ' Loops by position and writes only to keys that already exist, so the rule count stays
        ' fixed while the loop runs.
        For i = 0 To scriptingTool.Rules.Count - 1
            Dim rule As String = scriptingTool.Rules.Keys(i)
            Dim hasParentSection As Boolean = it.ParentSection IsNot Nothing
            Dim hasParentSubSection As Boolean = it.ParentSubSection IsNot Nothing

            ' Both sides are upper-cased, so "<%sectionnum%>" matches the same case as
            ' "<%SectionNum%>".
            Select Case rule.ToUpperInvariant()
                Case "<%SectionName%>".ToUpperInvariant()
                    If hasParentSection Then
                        scriptingTool.Rules(rule) = it.ParentSection.Name
                    Else
                        scriptingTool.Rules(rule) = ""
                    End If

                ' IsNumbered also covers a missing parent section, giving an empty value.
                Case "<%SectionNum%>".ToUpperInvariant()
                    If IsNumbered(it.ParentSection) Then
                        ' The ZeroBeforeSecNum setting is passed through; the padding itself is
                        ' decided by the section.
                        scriptingTool.Rules(rule) = it.ParentSection.GetSectionNumberWithZeroIfNeeded(scriptingTool.ZeroBeforeSecNum)
                    Else
                        scriptingTool.Rules(rule) = ""
                    End If

                Case "<%SubSectionName%>".ToUpperInvariant()
                    If hasParentSubSection Then
                        scriptingTool.Rules(rule) = it.ParentSubSection.Name
                    Else
                        scriptingTool.Rules(rule) = ""
                    End If

                ' Unlike the section number, the subsection number is taken as is, without the
                ' zero-padding option.
                Case "<%SubSectionNum%>".ToUpperInvariant()
                    If IsNumbered(it.ParentSubSection) Then
                        scriptingTool.Rules(rule) = it.ParentSubSection.SectionNumberString
                    Else
                        scriptingTool.Rules(rule) = ""
                    End If

                ' Falls back in order, e.g. an item in section "Intro" with no subsection gets
                ' "Intro".
                Case "<%SubSecNameElseSecName%>".ToUpperInvariant()
                    If hasParentSubSection Then
                        scriptingTool.Rules(rule) = it.ParentSubSection.Name
                    ElseIf hasParentSection Then
                        scriptingTool.Rules(rule) = it.ParentSection.Name
                    Else
                        scriptingTool.Rules(rule) = ""
                    End If
                ' The same fallback for numbers: subsection number if numbered, else the padded
                ' section number, else empty.
                Case "<%SubSecNumElseSecNum%>".ToUpperInvariant()
                    If IsNumbered(it.ParentSubSection) Then
                        scriptingTool.Rules(rule) = it.ParentSubSection.SectionNumberString
                    ElseIf IsNumbered(it.ParentSection) Then
                        scriptingTool.Rules(rule) = it.ParentSection.GetSectionNumberWithZeroIfNeeded(scriptingTool.ZeroBeforeSecNum)
                    Else
                        scriptingTool.Rules(rule) = ""
                    End If

                Case "<%SpaceIfSecNum%>".ToUpperInvariant()
                    If IsNumbered(it.ParentSection) Then
                        scriptingTool.Rules(rule) = " "
                    Else
                        scriptingTool.Rules(rule) = ""
                    End If

                Case "<%DotIfSecNum%>".ToUpperInvariant()
                    If IsNumbered(it.ParentSection) Then
                        scriptingTool.Rules(rule) = "."
                    Else
                        scriptingTool.Rules(rule) = ""
                    End If

                ' Subsection separators test for a non-empty number string rather than IsNumbered,
                ' unlike the subsection number rule above.
                Case "<%SpaceIfSubSecNum%>".ToUpperInvariant()
                    If ParentSubSectionHasNumberString(it.ParentSubSection) Then
                        scriptingTool.Rules(rule) = " "
                    Else
                        scriptingTool.Rules(rule) = ""
                    End If

                Case "<%DotIfSubSecNum%>".ToUpperInvariant()
                    If ParentSubSectionHasNumberString(it.ParentSubSection) Then
                        scriptingTool.Rules(rule) = "."
                    Else
                        scriptingTool.Rules(rule) = ""
                    End If

                ' True if either number exists, e.g. a numbered section with no subsection still
                ' yields " ".
                Case "<%SpaceIfSubSecOrSecNum%>".ToUpperInvariant()
                    If IsNumbered(it.ParentSection) OrElse ParentSubSectionHasNumberString(it.ParentSubSection) Then
                        scriptingTool.Rules(rule) = " "
                    Else
                        scriptingTool.Rules(rule) = ""
                    End If

                Case "<%DotIfSubSecOrSecNum%>".ToUpperInvariant()
                    If IsNumbered(it.ParentSection) OrElse ParentSubSectionHasNumberString(it.ParentSubSection) Then
                        scriptingTool.Rules(rule) = "."
                    Else
                        scriptingTool.Rules(rule) = ""
                    End If

                ' Depends only on whether a subsection exists, not on its numbering.
                Case "<%TiretIfInSubSec%>".ToUpperInvariant()
                    If hasParentSubSection Then
                        scriptingTool.Rules(rule) = "—"
                    Else
                        scriptingTool.Rules(rule) = ""
                    End If

                Case "<%SpaceIfInSubSec%>".ToUpperInvariant()
                    If hasParentSubSection Then
                        scriptingTool.Rules(rule) = " "
                    Else
                        scriptingTool.Rules(rule) = ""
                    End If

                ' The unknown key's value is left unchanged.
                Case Else
                    Logging.Log.Warning($"Incorrect Text Variable: {rule}")
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Null-safe, so callers can pass a missing parent directly.
    ''' </summary>
    Private Shared Function IsNumbered(section As Section) As Boolean
        Return section IsNot Nothing AndAlso section.IsNumbered
    End Function

    ''' <summary>
    ''' Null-safe; a subsection whose number string is null or empty counts as unnumbered here.
    ''' </summary>
    Private Shared Function ParentSubSectionHasNumberString(parentSubSection As SubSection) As Boolean
        Return parentSubSection IsNot Nothing AndAlso Not String.IsNullOrEmpty(parentSubSection.SectionNumberString)
    End Function
End Class
End Namespace
