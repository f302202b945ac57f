Imports LorviLin.Engine.ImportExcel.Recolor
Imports LorviLin.Engine.ImportExcel.Recolor.UI.AddEdit.ViewModels
Imports Xunit

Namespace Excel
    Public Class RecolorActionEditingTests
        <Fact>
        Public Sub ARecolorActionEditedBackGivesTheSameRule()
            Dim rule As New RecolorAction() With {
                .ElementType = ElementType.Fill,
                .SourceColor = New RGBColor(200, 10, 10),
                .DestColor = New RGBColor(0, 0, 0, True)}

            Dim editor As New AddEditActionViewModel(rule)

            Assert.Same(ToViewModel.ToTransparent, editor.SelectedTo)
            Dim choice = editor.Choice
            Assert.Equal(ElementType.Fill, choice.ElementType)
            Assert.Equal(200, CInt(choice.SourceColor.Value.R))
            Assert.True(choice.DestColor.Value.Transparent)
        End Sub

        <Fact>
        Public Sub FontsCannotBeMadeTransparent()
            Dim editor As New AddEditActionViewModel(Nothing)
            editor.SelectedTarget = editor.Targets.Single(Function(t) t.Type = ElementType.Fill)
            editor.SelectedTo = ToViewModel.ToTransparent

            editor.SelectedTarget = editor.Targets.Single(Function(t) t.Type = ElementType.Font)

            Assert.Same(ToViewModel.ToColor, editor.SelectedTo)
            Assert.DoesNotContain(ToViewModel.ToTransparent, editor.ToChoices)
            ' "All remaining colours" leaves the source colour out of the rule.
            editor.SelectedFrom = FromViewModel.FromAllRemaining
            Assert.Null(editor.Choice.SourceColor)
            editor.SelectedTo = ToViewModel.DoNothing
            Assert.Null(editor.Choice.DestColor)
        End Sub
    End Class
End Namespace
