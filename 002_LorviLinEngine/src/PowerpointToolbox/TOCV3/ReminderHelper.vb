Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.TOCV3
    Public NotInheritable Class ReminderHelper
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The marker shape that holds the name of the subsection the slide starts, or Nothing.
        ''' </summary>
        Public Shared Function GetSubSectionReminderShape(slide As MsPowerPoint.Slide) As MsPowerPoint.Shape
            Return slide.TryGetSubsectionMarker()
        End Function
    End Class
End Namespace
