Imports Microsoft.Office.Core
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.TOCV3
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace PowerpointToolbox.TOCV3

    ''' <summary>
    ''' Writes the reminders (the scripted shapes such as the section name that each content slide
    ''' repeats) and keeps the slide titles and subsection markers the agenda reads.
    ''' </summary>
    Public Class ReminderShapesDAL

        ''' <summary>
        ''' Name of the hidden shape that makes a slide start a subsection when subsections have no
        ''' divider; its text is the subsection name (see TryGetSubsectionMarker).
        ''' </summary>
        Public Const SubSectionMarkerName As String = "LorviLin SubSection Marker"

        Protected ReadOnly Property PresentationAsTocItem As IPresentationAsTocItem

        Protected ReadOnly Property Presentation As MsPowerPoint.Presentation
            Get
                Return PresentationAsTocItem.Pres
            End Get
        End Property

        Public Sub New(presentationAsTocItem As IPresentationAsTocItem)
            Me.PresentationAsTocItem = presentationAsTocItem
        End Sub

        ''' <summary>
        ''' With forceUpdate the reminders already on the slides are pasted again from their
        ''' templates; otherwise only their text is rewritten.
        ''' </summary>
        Public Sub UpdateRemindersAndSubSectionMarkers(tocShapes As TocShapes, uiDispatcher As IThreadDispatcher, statusDisplay As IStatusDisplay, forceUpdate As Boolean)
            Log.Info("Updating reminders : start")
            Dim reminderShapes = tocShapes.ReminderShapes
            If forceUpdate Then
                For Each reminder In reminderShapes.Values
                    reminder.DeleteFromSlides(PresentationAsTocItem)
                Next
            End If
            UpdateAllRemindersAndSubSectionMarkers(reminderShapes, uiDispatcher, statusDisplay)
            Log.Info("Updating reminders : success")
        End Sub

        ''' <summary>
        ''' Each content slide gets every reminder, its text written from the reminder's script and
        ''' the slide's parent section and subsection.
        ''' </summary>
        Protected Overridable Sub UpdateAllRemindersAndSubSectionMarkers(reminderShapes As Dictionary(Of String, ReminderShape), uiDispatcher As IThreadDispatcher, statusDisplay As IStatusDisplay)
            Dim scripts = PresentationAsTocItem.tocOptions.ActiveReminders.ReminderScriptList
            For Each reminder In reminderShapes.Values
                reminder.ScriptReminder.InitializeScriptKeysFromText(scripts(reminder.ID))
            Next

            Dim slides = Presentation.Slides
            For Each item As TocItem In PresentationAsTocItem.TocItems
                If item.Type <> TocItem.TocItemType.Slide Then Continue For
                Dim slideItem = DirectCast(item, SlideAsTocItem)
                Dim slide = slides(slideItem.currentSlideIndex)
                uiDispatcher.Dispatch(Sub() UpdateRemindersOnSlide(slideItem, slide, reminderShapes, scripts))
            Next
        End Sub

        Private Shared Sub UpdateRemindersOnSlide(slideItem As SlideAsTocItem, slide As MsPowerPoint.Slide,
                                                  reminderShapes As Dictionary(Of String, ReminderShape),
                                                  scripts As Dictionary(Of String, String))
            For Each reminder In reminderShapes.Values
                Dim tool As Tools.Scripting.ScriptingTool = reminder.ScriptReminder
                ScriptingToolFillingService.FillScriptingTool(tool, slideItem)
                Dim shape = CustomAlgo.TocAlgoElbeTro.RetreiveAndInsertIfMissing(reminder, slide)
                shape.TextFrame.TextRange.Text = tool.Replace(scripts(reminder.ID))
            Next
        End Sub

        ''' <summary>
        ''' The text of the title placeholder, "" for a slide without one.
        ''' </summary>
        Public Shared Function GetSlideTitle(slide As MsPowerPoint.Slide) As String
            Dim shapes = slide.Shapes
            If shapes.HasTitle <> MsoTriState.msoTrue Then Return ""
            Return shapes.Title.TextFrame.TextRange.Text
        End Function

        ''' <summary>
        ''' Writes the title placeholder, adding it when the layout has one and the slide lost it.
        ''' </summary>
        Public Shared Sub SetSlideTitle(slide As MsPowerPoint.Slide, title As String)
            Dim shapes = slide.Shapes
            Dim titleShape As MsPowerPoint.Shape
            If shapes.HasTitle = MsoTriState.msoTrue Then
                titleShape = shapes.Title
            Else
                Try
                    titleShape = shapes.AddTitle()
                Catch ex As Exception
                    Log.Info($"No title placeholder on slide {slide.SlideIndex}", ex)
                    Return
                End Try
            End If
            titleShape.TextFrame.TextRange.Text = title
        End Sub

        ''' <summary>
        ''' Names each slide item after its slide's title. Without allowDuplicateTitles, a slide
        ''' titled as the slide before it is left out of the list.
        ''' </summary>
        Public Shared Sub UpdateSlideItems(items As List(Of TocItem), pres As MsPowerPoint.Presentation, allowDuplicateTitles As Boolean)
            Dim slides = pres.Slides
            Dim previousTitle As String = Nothing
            For Each item In items.ToList()
                If item.Type <> TocItem.TocItemType.Slide Then
                    previousTitle = Nothing
                    Continue For
                End If
                Dim title = GetSlideTitle(slides(item.currentSlideIndex)).Trim()
                item.Name = title
                If Not allowDuplicateTitles AndAlso title = previousTitle Then items.Remove(item)
                previousTitle = title
            Next
        End Sub

        ''' <summary>
        ''' Adds the hidden marker that makes the slide start a subsection of the given level.
        ''' </summary>
        Public Shared Sub InsertSubSectionMarker(slide As MsPowerPoint.Slide, subSectionLevel As Integer)
            Dim marker = slide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, 0, 0, 10, 10)
            marker.Name = SubSectionMarkerName
            marker.Visible = MsoTriState.msoFalse
            marker.Tags.Add(TagKeys.ShapesTags.Toc.SubSectionLevel, subSectionLevel.ToString())
        End Sub

        ''' <summary>
        ''' The visible shapes of the reminders' storage layout, less the shapes that hide the TOC.
        ''' </summary>
        Public Shared Function GetRemindersLayoutAllNonHiddenNorHidingShapes(pres As MsPowerPoint.Presentation) As IEnumerable(Of MsPowerPoint.Shape)
            Dim layout = TocLayoutHelper.GetStorageLayout(TocTemplateShape.TemplateUseType.Reminder, pres.GetTocLayouts())
            If layout Is Nothing Then Return New List(Of MsPowerPoint.Shape)
            Dim result As New List(Of MsPowerPoint.Shape)
            For Each shape As MsPowerPoint.Shape In layout.Shapes
                If shape.Visible = MsoTriState.msoTrue AndAlso
                   Not TagKeys.ShapesTags.IsFoundOnShape(shape, TagKeys.PresentationTags.Toc.Master.Hiding.HideTOC) Then
                    result.Add(shape)
                End If
            Next
            Return result
        End Function
    End Class
End Namespace
