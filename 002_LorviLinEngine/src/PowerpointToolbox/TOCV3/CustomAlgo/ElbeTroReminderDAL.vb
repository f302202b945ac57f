' Refreshes the reminder text boxes that this PowerPoint table-of-contents variant places on
' content, section and TOC slides. UpdateAllRemindersAndSubSectionMarkers first caches the
' presentation title and subtitle from the title slide and picks the template shapes out of the
' supplied dictionary by ID. It then walks the TOC items in order and hands each slide's update to
' the UI dispatcher. The per-slide helpers read those cached fields, so the fields must be filled
' before the loop starts. Presentations flagged by TocAlgoElbeTro.PresUsesOldAlgoVersion get a
' bullet separator instead of a bar, and their TOC slides are also updated.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.PowerPoint.Utils.Text
Imports LorviLin.Engine.PowerPoint.TOCV3.Objects.TitleSlide
Imports LorviLin.Engine.PowerPoint.TOCV3.Parameters.TOCCustomAlgoOptions.SpecificAlgoOptions.BaseAlgoOptions
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace PowerpointToolbox.TOCV3.CustomAlgo
    Public Class ElbeTroReminderDAL
        Inherits ReminderShapesDAL

        ''' <summary>
        ''' Cached from the title slide's "Title" and "Subtitle" footer source shapes on each run;
        ''' both are reset to empty first, so a missing shape leaves no stale text.
        ''' </summary>
        Private _presTitle As String
        Private _presSubtitle As String
        ''' <summary>
        ''' Template reminder shapes, matched by ID, that RetreiveAndInsertIfMissing copies onto a
        ''' slide when the slide lacks them.
        ''' </summary>
        Private _shSectionTitle As ReminderShape
        Private _shSubSecNumber As ReminderShape
        Private _shReminderOnSecSlide As ReminderShape

        Public Sub New(presentationAsTocItem As IPresentationAsTocItem)
            MyBase.New(presentationAsTocItem)
        End Sub

        Protected Overrides Sub UpdateAllRemindersAndSubSectionMarkers(reminderShapes As Dictionary(Of String, ReminderShape), uiDispatcher As IThreadDispatcher, statusDisplay As IStatusDisplay)
            _presTitle = ""
            _presSubtitle = ""
            Dim textFrame As Microsoft.Office.Interop.PowerPoint.TextFrame
            Dim textRange As Microsoft.Office.Interop.PowerPoint.TextRange

            Dim slides = Presentation.Slides
            Dim slide As Microsoft.Office.Interop.PowerPoint.Slide


            Dim listShapeName As List(Of String) = New List(Of String) From {"Title", "Subtitle"}
            Dim titleSlideWrapper As ITitleSlideWrapper = PresentationAsTocItem.GetTitleSlideWrapper(listShapeName)
            ' Shapes with other IDs are ignored, and an ID absent from the dictionary leaves its
            ' field holding whatever a previous run stored.
            For Each reminderShape As ReminderShape In reminderShapes.Values
                Select Case reminderShape.ID
                    Case "SectionName"
                        _shSectionTitle = reminderShape
                    Case "4"
                        _shSubSecNumber = reminderShape
                    Case "ReminderOnSecSlide"
                        _shReminderOnSecSlide = reminderShape
                End Select
            Next

            If titleSlideWrapper IsNot Nothing Then
                Dim dicFooterShapes As Dictionary(Of String, Microsoft.Office.Interop.PowerPoint.Shape) = titleSlideWrapper.GetFooterSourceShapes(listShapeName)
                If dicFooterShapes.ContainsKey("Title") Then
                    textFrame = dicFooterShapes("Title").TextFrame
                    textRange = textFrame.TextRange
                    _presTitle = textRange.Text
                End If

                If dicFooterShapes.ContainsKey("Subtitle") Then
                    textFrame = dicFooterShapes("Subtitle").TextFrame
                    textRange = textFrame.TextRange
                    _presSubtitle = textRange.Text
                End If
            End If

            ' When slide titles serve as section markers, a fresh ScriptingToolReminder is built
            ' from the configured script on every run.
            Dim slideTitleAsReminder = PresentationAsTocItem.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.SlideTitleAsSectionMarker
            If slideTitleAsReminder.UseTitleAsReminder Then
                slideTitleAsReminder.ScriptTool = New ScriptingToolReminder(False)
                slideTitleAsReminder.ScriptTool.InitializeScriptKeysFromText(slideTitleAsReminder.script)
            End If

            Dim presCreatedWithOldAlgo As Boolean = TocAlgoElbeTro.PresUsesOldAlgoVersion(Presentation)

            ' Holds the design of the latest section, or of a subsection with its own slide;
            ' slides before the first such item keep their design because this is still Nothing.
            Dim currentDesign As Microsoft.Office.Interop.PowerPoint.Design = Nothing
            For Each tocItem As TocItem In PresentationAsTocItem.TocItems
                ' Items are visited in TOC order, so each content slide sees the design of the
                ' section slide that precedes it.
                slide = slides(tocItem.currentSlideIndex)
                If tocItem.Type = TocItem.TocItemType.Slide Then
                    ' Only slides whose design name contains "BRIRITEC" are moved to the section's
                    ' design. Slides with any other design are left as they are.
                    If currentDesign IsNot slide.Design AndAlso currentDesign IsNot Nothing AndAlso slide.Design.Name.Contains("BRIRITEC") Then
                        slide.Design = currentDesign
                    End If
                    ' Reminders on content slides are refreshed only when exactly three reminder
                    ' shapes were supplied; the design change above happens regardless.
                    If reminderShapes.Count = 3 Then uiDispatcher.Dispatch(Sub() UpdateRemindersOnSlideCustom(tocItem, presCreatedWithOldAlgo))
                ElseIf tocItem.Type = TocItem.TocItemType.Section OrElse
                       (tocItem.Type = TocItem.TocItemType.SubSection AndAlso PresentationAsTocItem.tocOptions.SubSectionsHaveSlide) Then
                    currentDesign = slide.Design
                    uiDispatcher.Dispatch(Sub() UpdateRemindersOnSectionSlide(tocItem, Presentation, presCreatedWithOldAlgo))
                ElseIf tocItem.Type = TocItem.TocItemType.TocSlide Then
                    If presCreatedWithOldAlgo Then
                        ' TOC slides are updated only for presentations built with the old
                        ' algorithm.
                        uiDispatcher.Dispatch(Sub() UpdateRemindersOnTocSlide(tocItem, Presentation))
                    End If
                End If
            Next

        End Sub


        ''' <summary>
        ''' Fills the subsection-number and section-title reminders on a content slide, inserting
        ''' either shape from its template when it is missing.
        ''' </summary>
        Private Sub UpdateRemindersOnSlideCustom(sliItem As SlideAsTocItem, presCreatedWithOldAlgo As Boolean)
            Dim slide As Microsoft.Office.Interop.PowerPoint.Slide = PresentationAsTocItem.Pres.Slides(sliItem.currentSlideIndex)

            ' Any error while reading the layout name is swallowed, and the slide is then
            ' processed as usual.
            Try
                If slide.CustomLayout.Name = "Contacts" OrElse (slide.CustomLayout.Name = "Avertissements" AndAlso Not presCreatedWithOldAlgo) Then
                    'Do not add a reminder for the layout "Contacts", nor for "Avertissements" if the presentation was not created using the old algo
                    Return
                End If
            Catch
            End Try

            'Update Reminders
            Dim textRange As Microsoft.Office.Interop.PowerPoint.TextRange
            Dim textFrame As Microsoft.Office.Interop.PowerPoint.TextFrame

            Dim shSubSecNumber As Microsoft.Office.Interop.PowerPoint.Shape = TocAlgoElbeTro.RetreiveAndInsertIfMissing(_shSubSecNumber, slide)
            textFrame = shSubSecNumber.TextFrame
            textRange = textFrame.TextRange
            ' A single space is written when either parent is missing, so a slide sitting directly
            ' under a section gets " " instead of a number.
            If sliItem.ParentSubSection Is Nothing OrElse sliItem.ParentSection Is Nothing Then
                textRange.Text = " "
            Else
                textRange.Text = sliItem.ParentSubSection.SectionNumberString
            End If

            Dim shSectionTitle As Microsoft.Office.Interop.PowerPoint.Shape = TocAlgoElbeTro.RetreiveAndInsertIfMissing(_shSectionTitle, slide)
            ' This runs before the section-title text is built, so for a slide without a parent
            ' section the fallback below reads the title just written here.
            If PresentationAsTocItem.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.UseSlideTitleAsSubSectionMarker Then
                If sliItem.ParentSubSection IsNot Nothing Then
                    SetSlideTitle(slide, sliItem.ParentSubSection.Name)
                Else
                    SetSlideTitle(slide, "")
                End If
            End If
            textFrame = shSectionTitle.TextFrame
            textRange = textFrame.TextRange
            ' Example: title "Report" and section "Intro" give "Report  |  Intro", or "Report  •
            ' Intro" for old-algorithm presentations.
            Dim separator As String = "  |  "
            If presCreatedWithOldAlgo Then
                separator = "  •  "
            End If
            If sliItem.ParentSection Is Nothing Then
                ' Without a parent section, the slide's own title follows the separator.
                textRange.Text = _presTitle & separator & GetSlideTitle(slide)
            Else
                textRange.Text = _presTitle & separator & sliItem.ParentSection.Name
            End If
        End Sub

        ''' <summary>
        ''' Section slides show the presentation title and subtitle, not the section name, for
        ''' example "Report  |  Q3 review".
        ''' </summary>
        Private Sub UpdateRemindersOnSectionSlide(slideItem As Section, pres As Microsoft.Office.Interop.PowerPoint.Presentation, presCreatedWithOldAlgo As Boolean)
            Dim slide As Microsoft.Office.Interop.PowerPoint.Slide = pres.Slides(slideItem.currentSlideIndex)

            'Update Reminders
            Dim textRange As Microsoft.Office.Interop.PowerPoint.TextRange
            Dim textFrame As Microsoft.Office.Interop.PowerPoint.TextFrame

            Dim shReminderOnSecSlide As Microsoft.Office.Interop.PowerPoint.Shape = TocAlgoElbeTro.RetreiveAndInsertIfMissing(_shReminderOnSecSlide, slide)
            textFrame = shReminderOnSecSlide.TextFrame
            textRange = textFrame.TextRange
            Dim separator As String = "  |  "
            If presCreatedWithOldAlgo Then
                separator = "  •  "
            End If
            textRange.Text = _presTitle & separator & _presSubtitle
        End Sub

        ''' <summary>
        ''' Called only for old-algorithm presentations, hence the fixed bullet separator; the
        ''' slide's own title follows the presentation title.
        ''' </summary>
        Private Sub UpdateRemindersOnTocSlide(tocSlide As TocSlide, pres As Microsoft.Office.Interop.PowerPoint.Presentation)
            Dim slide As Microsoft.Office.Interop.PowerPoint.Slide = pres.Slides(tocSlide.currentSlideIndex)


            'Update Reminders
            Dim textRange As Microsoft.Office.Interop.PowerPoint.TextRange
            Dim textFrame As Microsoft.Office.Interop.PowerPoint.TextFrame

            Dim shSectionTitle As Microsoft.Office.Interop.PowerPoint.Shape = TocAlgoElbeTro.RetreiveAndInsertIfMissing(_shSectionTitle, slide)
            textFrame = shSectionTitle.TextFrame
            textRange = textFrame.TextRange
            textRange.Text = _presTitle & "  •  " & ReminderShapesDAL.GetSlideTitle(slide)

        End Sub


    End Class
End Namespace
