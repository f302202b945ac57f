' Chooses which organizer arranges the shapes of one slide: a duplicate-slide organizer when the
' shapes must be split, otherwise a plain shape organizer.
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model.DuplicateSlide

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
Public Class OrganizerFactory

    Private ReadOnly _slide As MsPowerPoint.Slide
    Private ReadOnly _doNotRefreshPaneNext As System.Action


    Public Sub New(slide As MsPowerPoint.Slide, doNotRefreshPaneNext As System.Action)
        _slide = slide
        _doNotRefreshPaneNext = doNotRefreshPaneNext
    End Sub


    ''' <summary>
    ''' The slide, shapesPerSlide and the stored callback reach only the splitting organizer; when
    ''' needSplit is False they are ignored.
    ''' </summary>
    Public Function GetOrganizer(needSplit As Boolean, shapesPerSlide As Integer) As IOrganizer
        If needSplit Then
            Return New DuplicateSlideOrganizer(_slide, shapesPerSlide, _doNotRefreshPaneNext)
        Else
            Return New Model.ShapeOrganizer()
        End If
    End Function

End Class
End Namespace
