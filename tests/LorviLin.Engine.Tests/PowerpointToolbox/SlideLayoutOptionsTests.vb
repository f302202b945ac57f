Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerpointToolbox.SlideOptions
Imports Xunit

Namespace PowerpointToolbox
    ''' <summary>
    ''' The layouts whose slides get no breadcrumb nor reminders, as the agenda options mark them.
    ''' </summary>
    Public Class SlideLayoutOptionsTests
        <Fact>
        Public Sub AMarkedLayoutsSlidesGetNoRemindersUntilTheMarkIsRemoved()
            Dim presentation = New Application().Presentations.Add()
            Dim layout = presentation.SlideMaster.CustomLayouts(2)
            Dim slide = presentation.Slides.AddSlide(1, layout)

            Assert.False(SlideLayoutOptionHelper.GetOptions(slide).NoBreadcrumbNorReminder)
            SlideLayoutOptionHelper.AddShapeToDisableRemindersAndBreadcrumbs(layout)
            SlideLayoutOptionHelper.AddShapeToDisableRemindersAndBreadcrumbs(layout)

            Assert.True(SlideLayoutOptionHelper.GetOptions(slide).NoBreadcrumbNorReminder)
            Assert.Equal(1, layout.Shapes.Cast(Of Shape)().Count(Function(s) s.Name = SlideLayoutOptionHelper.OptionsShapeName))
            Assert.False(SlideLayoutOptionHelper.HasNoBreadcrumbNorReminderProperty(presentation.SlideMaster.CustomLayouts(3)))

            SlideLayoutOptionHelper.RemoveShapeFromLayout(layout)
            Assert.False(SlideLayoutOptionHelper.HasNoBreadcrumbNorReminderProperty(layout))
        End Sub
    End Class
End Namespace
