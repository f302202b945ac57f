' Represents one reminder template shape: a TOC template of the Reminder kind, found on slides and
' in the storage layout by matching its ID tag. Removing it from the presentation goes through
' each slide-type TOC item. On every such slide, the first tagged shape is deleted and any further
' matches only lose their tags. DeleteFromStorage reaches the reminder storage layout through the
' parent's TocLayout. ScriptingTags holds the text placeholders, which GetAllTextVariables
' collects by reflection.
Imports System.Reflection
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.TOCV3
    Public Class ReminderShape
        Inherits TocTemplateShape

        Public Const SubsectionNameReminderID As String = "1" 'I kept the name but the id can be in a subsection since 3

        Public ReadOnly ScriptReminder As ScriptingToolReminder

        Public Sub New(uid As String, shT As TemplateShapeType, ByRef tocShapesSet As TocShapes, scriptingToolReminder As ScriptingToolReminder)
            ' The use type is fixed to Reminder, so every instance is looked up in the reminder
            ' storage layout.
            MyBase.New(uid, TemplateUseType.Reminder, shT, tocShapesSet)
            ScriptReminder = scriptingToolReminder
        End Sub

        Friend Sub DeleteFromSlides(toc As IPresentationAsTocItem)
            Log.Info("Removing reminder from presentation : start")
            For Each item As TocItem In toc.TocItems
                ' Only slide items are mapped to a slide; all other item types are skipped.
                If item.Type <> TocItem.TocItemType.Slide Then Continue For
                ' currentSlideIndex is used directly as the index into the Slides collection.
                Dim slide = toc.Pres.Slides(item.currentSlideIndex)
                DeleteReminderFromSlide(slide)
            Next
            Log.Info("Removing reminder from presentation : success")
        End Sub

        Public Function IsPresentOnSlide(slide As Slide) As Boolean
            Dim reminderShapes = ToolsPpt.GetShapeListFromTag(slide.ShapeList(), IDTagKey, ID)
            Return reminderShapes.Any()
        End Function

        Public Sub DeleteReminderFromSlide(slide As Slide)
            Dim reminderShapes = ToolsPpt.GetShapeListFromTag(slide.ShapeList(), IDTagKey, ID)
            ' A slide with no tagged shape is left untouched and nothing is logged.
            If Not reminderShapes.Any() Then Exit Sub
            ' Only the first match is deleted. Later matches are treated as copies: they stay on
            ' the slide but lose their TOC tags, so they are no longer found as this reminder. For
            ' example, three tagged shapes leave two untagged shapes.
            reminderShapes.First().Delete()
            Log.Info("Removing reminder from presentation : deleted reminder on slide " & slide.SlideIndex & ", ID=" & ID)
            For Each reminderCopy As Shape In reminderShapes.Skip(1)
                RemoveTocShapeTags(reminderCopy)
                Log.Info("Removing reminder from presentation : removed tag from a reminder copy on slide " & slide.SlideIndex & ", ID=" & ID)
            Next
        End Sub

        Friend Sub DeleteFromStorage()
            Log.Info("Removing reminder from storage : start")
            ' Any exception is logged and swallowed, so callers never see a failure from this
            ' method.
            Try
                Dim layout = _parent.TocLayout.GetStorageLayout(TemplateUseType.Reminder, True)
                ' If the reminder is not in the storage layout, nothing is deleted.
                If FoundInCustomLayout(layout) Then
                    With layout.Shapes
                        Dim templateShapes As List(Of Shape) = ToolsPpt.GetShapeListFromTag(.ToList(), IDTagKey, Me._ID)

                        If templateShapes Is Nothing OrElse templateShapes.Count = 0 Then
                            Log.Error("Removing reminder from storage : reminder not found in storage layout")
                        Else
                            ' Only the first tagged shape in the storage layout is removed.
                            templateShapes(0).Delete()
                        End If
                    End With
                End If
            Catch ex As Exception
                Log.Info("Removing reminder from storage : failed", ex)
            End Try
            Log.Info("Removing reminder from storage : success")
        End Sub

        ''' <summary>
        ''' Return the list of scripting text variables for reminders. (e.g. '&lt;%SectionName%&gt;')
        ''' </summary>
        Public Shared Function GetAllTextVariables() As List(Of String)
            ' IsLiteral and not IsInitOnly selects Const fields only, so the result holds the
            ' values of the 14 ScriptingTags constants.
            Return GetType(ScriptingTags).GetFields() _
                .Where(Function(f) f.IsLiteral AndAlso Not f.IsInitOnly) _
                .Select(Function(f) CStr(f.GetValue(Nothing))).ToList()
        End Function

        Public Structure CompatibilityReminderIDs
            Public Const SectionTitle As String = "SectionName"
            Public Const SectionNumber As Integer = 3
            Public Const SubSectionNumber As Integer = 4

        End Structure

        ''' <summary>
        ''' Each constant's value is a placeholder of the form &lt;%Name%&gt;; GetAllTextVariables
        ''' reads these by reflection, so a new Const added here is picked up automatically.
        ''' </summary>
        Public Structure ScriptingTags
            Public Const SectionName As String = "<%SectionName%>"
            Public Const SubSectionName As String = "<%SubSectionName%>"
            Public Const SectionNum As String = "<%SectionNum%>"
            Public Const SubSectionNum As String = "<%SubSectionNum%>"
            Public Const SubsecNumElseSecNum As String = "<%SubSecNumElseSecNum%>"
            Public Const SubsecNameElseSecName As String = "<%SubSecNameElseSecName%>"
            Public Const SpaceIfSecNum As String = "<%SpaceIfSecNum%>"
            Public Const DotIfSecNum As String = "<%DotIfSecNum%>"
            Public Const SpaceIfSubSecNum As String = "<%SpaceIfSubSecNum%>"
            Public Const DotIfSubSecNum As String = "<%DotIfSubSecNum%>"
            Public Const SpaceIfSubSecOrSecNum As String = "<%SpaceIfSubSecOrSecNum%>"
            Public Const DotIfSubSecOrSecNum As String = "<%DotIfSubSecOrSecNum%>"
            Public Const TiretIfInSubSec As String = "<%TiretIfInSubSec%>"
            Public Const SpaceIfInSubSec As String = "<%SpaceIfInSubSec%>"
        End Structure
    End Class
End Namespace
