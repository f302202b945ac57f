Imports LorviLin.Engine.PowerBiV2.Model.Tag
Imports LorviLin.Engine.PowerBiV2.Service
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports Xunit

Namespace PowerBi
    ''' <summary>
    ''' The update of a tagged shape starts by reading its tag: a current tag gives back the visual
    ''' to capture again, a tag from a newer major version or a broken tag gives none.
    ''' </summary>
    Public Class PowerBiTagParserTests
        <Fact>
        Public Sub ACurrentTagGivesBackTheVisualToUpdate()
            Dim tag = "{""Version"":""2.0"",""Type"":0,""VisualConfiguration"":{""Id"":""report-1"",""VisualName"":""v1"",""VisualPageName"":""p1"",""State"":""s""},""VisualMetadata"":{""VisualName"":""Sales"",""WorkspaceName"":""Team""},""Runtime"":""Edge""}"

            Dim result = New PowerBiTagParser().TryParseTag(tag)

            Assert.Equal(IPowerBiTagParser.Status.Success, result.Status)
            Assert.Equal("report-1", result.value.VisualConfiguration.Id)
            Assert.Equal("Sales", result.value.VisualMetadata.VisualName)
        End Sub

        <Theory>
        <InlineData("{""Version"":""3.0""}", IPowerBiTagParser.Status.Incompatible)>
        <InlineData("{""Version"":""2""}", IPowerBiTagParser.Status.Failed)>
        <InlineData("not json", IPowerBiTagParser.Status.Failed)>
        Public Sub ATagFromANewerMajorVersionOrABrokenTagGivesNoVisual(tag As String, expected As IPowerBiTagParser.Status)
            Dim result = New PowerBiTagParser().TryParseTag(tag)

            Assert.Equal(expected, result.Status)
            Assert.Null(result.value)
        End Sub
    End Class
End Namespace
