' Switches a single selected slide to the next custom layout of its master, wrapping from the last
' layout to the first. Empty or multi-slide selections are ignored.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerpointToolbox
Public NotInheritable Class SlideFormat


    ''' <summary>
    ''' Private so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()

    End Sub

    Friend Shared Sub ApplyNextAvailableLayout(ByVal selectedSlides As SlideRange)
        If selectedSlides IsNot Nothing AndAlso selectedSlides.Count = 1 Then
            Dim customLayouts As CustomLayouts = selectedSlides.Master.CustomLayouts
            CycleBetweenLayouts(selectedSlides, customLayouts)
        End If
    End Sub

    ''' <summary>
    ''' Layouts are matched by reference. With 5 layouts, a slide on layout 5 moves to layout 1. If
    ''' no layout matches, the slide is left unchanged.
    ''' </summary>
    Private Shared Sub CycleBetweenLayouts(ByVal slide As SlideRange, ByVal customLayouts As CustomLayouts)
        For i = 1 To customLayouts.Count
            If slide.CustomLayout Is customLayouts.Item(i) Then
                If i = customLayouts.Count Then
                    slide.CustomLayout = customLayouts.Item(1) ' Cycle between available layouts
                Else
                    slide.CustomLayout = customLayouts.Item(i + 1)
                End If
                Exit For
            End If
        Next
    End Sub
End Class

End Namespace
