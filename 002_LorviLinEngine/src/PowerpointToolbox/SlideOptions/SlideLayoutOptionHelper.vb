Imports Microsoft.Office.Core

Namespace PowerpointToolbox.SlideOptions
    ''' <summary>
    ''' Options a layout gives the slides made from it, kept by a hidden marker shape on the layout
    ''' whose tags hold them: a layout marked NoBreadcrumbNorReminder gets neither breadcrumb nor
    ''' reminders on its slides.
    ''' </summary>
    Public NotInheritable Class SlideLayoutOptionHelper
        Public Const OptionsShapeName As String = "LorviLin Slide Layout Options"
        Private Const NoBreadcrumbNorReminderTag As String = "NOBREADCRUMBNORREMINDER"
        Private Const NoBreadcrumbTag As String = "NOBREADCRUMB"

        Private Sub New()
        End Sub

        Public Shared Function GetOptions(slide As MsPowerPoint.Slide) As SlideLayoutOptions
            Return GetOptions(slide.CustomLayout)
        End Function

        Public Shared Function GetOptions(layout As MsPowerPoint.CustomLayout) As SlideLayoutOptions
            Dim marker = FindMarker(layout)
            If marker Is Nothing Then Return New SlideLayoutOptions(False, False)
            Return New SlideLayoutOptions(TagKeys.ShapesTags.IsFoundOnShape(marker, NoBreadcrumbNorReminderTag),
                                          TagKeys.ShapesTags.IsFoundOnShape(marker, NoBreadcrumbTag))
        End Function

        Public Shared Function HasNoBreadcrumbNorReminderProperty(layout As MsPowerPoint.CustomLayout) As Boolean
            Return GetOptions(layout).NoBreadcrumbNorReminder
        End Function

        Public Shared Sub AddShapeToDisableRemindersAndBreadcrumbs(layout As MsPowerPoint.CustomLayout)
            RemoveShapeFromLayout(layout)
            Dim marker = layout.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, 0, 0, 10, 10)
            marker.Name = OptionsShapeName
            marker.Visible = MsoTriState.msoFalse
            marker.Tags.Add(NoBreadcrumbNorReminderTag, "1")
        End Sub

        Public Shared Sub RemoveShapeFromLayout(layout As MsPowerPoint.CustomLayout)
            Dim marker = FindMarker(layout)
            While marker IsNot Nothing
                marker.Delete()
                marker = FindMarker(layout)
            End While
        End Sub

        Private Shared Function FindMarker(layout As MsPowerPoint.CustomLayout) As MsPowerPoint.Shape
            For Each shape As MsPowerPoint.Shape In layout.Shapes
                If shape.Name = OptionsShapeName Then Return shape
            Next
            Return Nothing
        End Function
    End Class

    Public Class SlideLayoutOptions
        Public ReadOnly Property NoBreadcrumbNorReminder As Boolean
        Public ReadOnly Property NoBreadcrumb As Boolean

        Public Sub New(noBreadcrumbNorReminder As Boolean, noBreadcrumb As Boolean)
            Me.NoBreadcrumbNorReminder = noBreadcrumbNorReminder
            Me.NoBreadcrumb = noBreadcrumb
        End Sub
    End Class
End Namespace
