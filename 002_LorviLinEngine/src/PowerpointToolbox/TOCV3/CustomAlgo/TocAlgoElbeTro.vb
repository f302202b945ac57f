Namespace PowerpointToolbox.TOCV3.CustomAlgo

    ''' <summary>
    ''' Reminders written by ElbeTroReminderDAL (deck title and section on every slide), title
    ''' slides recognised by their "Couverture" layout (ElbeTroSlideDAL).
    ''' </summary>
    Public Class TocAlgoElbeTro
        Inherits TOCalgorithm

        Public Const AlgoUID As String = "TocAlgoElbeTro"

        ''' <summary>
        ''' Written on the presentation when this algorithm is attached; presentations attached
        ''' before it existed use the old layout of the reminders.
        ''' </summary>
        Friend Const AlgoVersionTag As String = "LorviLinTocAlgoElbeTroVersion"
        Friend Const CurrentAlgoVersion As String = "2"

        Public Overrides ReadOnly Property UID As String
            Get
                Return AlgoUID
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return "ElbeTro"
            End Get
        End Property

        Public Overrides ReadOnly Property Description As String
            Get
                Return "Differences with the base algorithm : " & Environment.NewLine &
                    "- Reminders show the presentation title with the section name" & Environment.NewLine &
                    "- Title slides are the slides of the layout ""Couverture"""
            End Get
        End Property

        Public Sub New(reminderShapesDAL As ReminderShapesDAL, slideDAL As SlideDAL, shapeDAL As ShapeDAL)
            MyBase.New(reminderShapesDAL, slideDAL, shapeDAL)
        End Sub

        Public Overrides Sub AttachAlgoToPres(pres As MsPowerPoint.Presentation)
            MyBase.AttachAlgoToPres(pres)
            pres.Tags.Add(AlgoVersionTag, CurrentAlgoVersion)
        End Sub

        Public Shared Function PresUsesOldAlgoVersion(pres As MsPowerPoint.Presentation) As Boolean
            Return TagKeys.PresentationTags.GetFromPres(pres, AlgoVersionTag) <> CurrentAlgoVersion
        End Function

        ''' <summary>
        ''' The shape of the slide that carries the reminder's ID, pasted from its template when the
        ''' slide has none.
        ''' </summary>
        Public Shared Function RetreiveAndInsertIfMissing(reminderShape As ReminderShape, slide As MsPowerPoint.Slide) As MsPowerPoint.Shape
            For Each shape As MsPowerPoint.Shape In slide.Shapes
                If TagKeys.ShapesTags.GetTagOrNothing(shape, TocTemplateShape.IDTagKey) = reminderShape.ID Then Return shape
            Next
            Return reminderShape.PasteShape(slide, True)
        End Function
    End Class
End Namespace
