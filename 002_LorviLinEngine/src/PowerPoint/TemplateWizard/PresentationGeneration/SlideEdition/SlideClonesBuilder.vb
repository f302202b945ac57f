' Turns a slide clone part id into the list of clones to insert. It finds the configured clone
' variable whose id matches case-insensitively and asks it to build clones from the wizard field
' values and shape part ids. A missing variable or a TemplateWizardException is logged and yields
' an empty list, so callers insert nothing instead of failing. Any other exception still
' propagates to the caller.
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Async

Namespace PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition

    Public Class SlideClonesBuilder
        Implements ISlideClonesBuilder

        Private ReadOnly _statusDisplay As IStatusDisplay
        Private ReadOnly _mainThreadDispatcher As IThreadDispatcher
        Private ReadOnly Property SlideCloneVariables As List(Of SlideCloneVariable)
        Private ReadOnly Property ValuesByWizardField As Dictionary(Of String, String)

        Public Sub New(slideCloneVariables As List(Of SlideCloneVariable),
                       valuesByWizardField As Dictionary(Of String, String),
                       statusDisplay As IStatusDisplay,
                       mainThreadDispatcher As IThreadDispatcher)
            _statusDisplay = statusDisplay
            _mainThreadDispatcher = mainThreadDispatcher
            Me.SlideCloneVariables = slideCloneVariables
            Me.ValuesByWizardField = valuesByWizardField
        End Sub

        Public Async Function BuildClonesAsync(slideClonePartId As String, shapePartIds As IEnumerable(Of String)) _
            As Threading.Tasks.Task(Of List(Of SlideClone)) _
        Implements ISlideClonesBuilder.BuildClonesAsync
            ' Any runs before Single so that a missing id is logged and returns empty. Two
            ' variables whose ids differ only by case would make Single throw instead.
            If Not SlideCloneVariables.Any(Function(variable) String.Equals(variable.Id, slideClonePartId, StringComparison.OrdinalIgnoreCase)) Then
                Log.Error($"Template Wizard Configuration: slide clone variable named {slideClonePartId} not found")
                Return New List(Of SlideClone)
            End If
            Dim slideCloneVariable As SlideCloneVariable =
                    SlideCloneVariables.Single(
                        Function(variable) String.Equals(variable.Id, slideClonePartId, StringComparison.OrdinalIgnoreCase))
            ' Only TemplateWizardException is caught here.
            Try
                Dim clones As List(Of SlideClone) = Await slideCloneVariable _
                        .GetClonesAsync(ValuesByWizardField, shapePartIds, _statusDisplay, _mainThreadDispatcher)
                Return clones
            Catch configurationException As TemplateWizardException
                Log.Error($"Template Wizard: a problem occurred while trying to clone Slide Part {slideClonePartId}", configurationException)
                Return New List(Of SlideClone)
            End Try
        End Function

    End Class

End Namespace
