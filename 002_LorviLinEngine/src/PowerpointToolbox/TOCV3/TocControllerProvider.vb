Imports LorviLin.Engine.PowerPoint.ShapeManipulation.Locker
Imports LorviLin.Engine.PowerPoint.TOCV3
Imports LorviLin.Engine.PowerPoint.TOCV3.Operations
Imports LorviLin.Engine.PowerPoint.TOCV3.Refresh
Imports LorviLin.Engine.PowerpointToolbox.Templates

Namespace PowerpointToolbox.TOCV3
    ''' <summary>
    ''' One TocController per presentation, built on first request with the algorithm the
    ''' presentation names and kept for the later requests.
    ''' </summary>
    Public NotInheritable Class TocControllerProvider
        Private Shared ReadOnly Controllers As New Dictionary(Of MsPowerPoint.Presentation, TocController)

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Without a presentation, the active presentation's controller.
        ''' </summary>
        Public Shared Function GetActiveController(Optional presentation As MsPowerPoint.Presentation = Nothing) As TocController
            If presentation Is Nothing Then presentation = Engine.PowerPoint.Application.ActivePresentation
            Dim controller = GetExistingControllerOrNothing(presentation)
            If controller Is Nothing Then
                controller = CreateController(presentation)
                Controllers(presentation) = controller
            End If
            Return controller
        End Function

        Public Shared Function GetExistingControllerOrNothing(presentation As MsPowerPoint.Presentation) As TocController
            Dim controller As TocController = Nothing
            Controllers.TryGetValue(presentation, controller)
            Return controller
        End Function

        Private Shared Function CreateController(presentation As MsPowerPoint.Presentation) As TocController
            Dim presentationAsTocItem As New PresentationAsTocItem(presentation)
            Dim algorithm = presentationAsTocItem.GetTocAlgorithm()
            Dim template As New Lazy(Of Template)(Function() FindTemplateOf(presentation))
            Dim operationFactory As New AgendaOperationFactory(New LockedSlideWatermarker())
            Return New TocController(presentationAsTocItem, template, algorithm,
                                     New TocShapes(algorithm, presentationAsTocItem),
                                     New RemindersMigrator(presentationAsTocItem),
                                     New RefreshSequenceFactory(operationFactory), operationFactory)
        End Function

        ''' <summary>
        ''' The template whose ID the presentation carries, Nothing when there is none.
        ''' </summary>
        Private Shared Function FindTemplateOf(presentation As MsPowerPoint.Presentation) As Template
            If Not Template.HasTemplateID(presentation) Then Return Nothing
            Dim found As Template = Nothing
            TemplateList.GetInstance(False).StaticTemplateListById.TryGetValue(Template.GetTemplateID(presentation), found)
            Return found
        End Function
    End Class
End Namespace
