Imports LorviLin.Engine.PowerPoint.TemplateWizard.UI.ViewModel
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields
Imports Xunit

Namespace PowerPoint
    Public Class TemplateWizardListUpdateTests
        <Fact>
        Public Sub AListViewModelReadsTheLoadStateAndFollowsLaterFailures()
            Dim loaded As New FieldUpdateStatus()
            loaded.RaiseIsLoaded()
            Dim afterLoad As New ListUpdateViewModel(loaded)
            Assert.False(afterLoad.IsLoading)
            Assert.True(afterLoad.IsEnabled)

            Dim pending As New FieldUpdateStatus()
            Dim whileLoading As New ListUpdateViewModel(pending)
            Assert.True(whileLoading.IsLoading)
            pending.RaiseUpdateFailed()
            Assert.True(whileLoading.HasFailed)
            Assert.False(whileLoading.IsEnabled)
        End Sub
    End Class
End Namespace
