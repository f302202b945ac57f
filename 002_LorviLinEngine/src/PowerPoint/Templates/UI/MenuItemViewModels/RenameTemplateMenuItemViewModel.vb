' Menu entry that renames a template by asking the user for a new short name and details. It fills
' a two-field prompt with the template's current values. It stops if the prompt is cancelled or if
' both fields come back unchanged. Otherwise it renames through the repository by template ID,
' then records a stats action and raises CommandProcessed. This class only reads the held Template
' object and never writes to it.
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.Templates.UI.MenuItemViewModels
    ''' <inheritdoc />
    Public Class RenameTemplateMenuItemViewModel
        Implements ILeafMenuItemViewModel

        Private ReadOnly _templateRepository As ITemplateRepository
        Private ReadOnly _templateDetailsFromUserRetriever As ITemplateDetailsFromUserRetriever
        ''' <summary>
        ''' Supplies the ID used for the rename and the values shown in the prompt; the rename
        ''' itself goes through the repository.
        ''' </summary>
        Private ReadOnly _template As Template

        ''' <inheritdoc />
        Public ReadOnly Property Command As ICommand = New ActionCommand(AddressOf RenameTemplate, True, "Template Manager rename template") Implements ILeafMenuItemViewModel.Command
        ''' <inheritdoc />
        Public ReadOnly Property Label As String = Messages.Instance.Common.Rename Implements ILeafMenuItemViewModel.Label
        ''' <inheritdoc />
        Public ReadOnly Property Tooltip As String = Nothing Implements ILeafMenuItemViewModel.Tooltip
        ''' <inheritdoc />
        Public ReadOnly Property IconKey As String = "EraseIcon" Implements ILeafMenuItemViewModel.IconKey
        ''' <inheritdoc />
        Public ReadOnly Property IsEnabled As Boolean = True Implements ILeafMenuItemViewModel.IsEnabled

        ''' <inheritdoc />
        Public Event CommandProcessed As ILeafMenuItemViewModel.CommandProcessedEventHandler _
            Implements ILeafMenuItemViewModel.CommandProcessed

        Public Sub New(ByVal templateRepository As ITemplateRepository,
                       ByVal templateDetailsFromUserRetriever As ITemplateDetailsFromUserRetriever,
                       ByVal template As Template)
            _templateRepository = templateRepository
            _templateDetailsFromUserRetriever = templateDetailsFromUserRetriever
            _template = template
        End Sub

        Private Sub RenameTemplate()
            Dim currentShortName = _template.ShortName
            Dim currentDetails = _template.Details
            ' Arguments are the dialog title, the confirm caption and the two pre-filled values;
            ' the result's Input1 holds the short name and Input2 the details.
            Dim input = _templateDetailsFromUserRetriever.GetFromUser(Messages.PowerPoint.TemplateManager.RenameTemplateTitle,
                                                                      Messages.Common2.Rename,
                                                                      currentShortName,
                                                                      currentDetails)
            ' Cancel ends the command with no repository call, no tracking and no event.
            If input.Canceled Then
                Return
            End If

            Dim newShortName = input.Input1.Text
            Dim newDetails = input.Input2.Text
            ' Example: current "Q3" / "Sales" returned as "Q3" / "Sales" renames nothing.
            ' Returning "Q3" / "Sales EU" changes only the details, which is enough to rename.
            If newShortName = currentShortName AndAlso newDetails = currentDetails Then
                Return
            End If
            ' The template is addressed by ID, not by name, so the lookup still works while its
            ' names are being replaced.
            _templateRepository.Rename(_template.ID, newShortName, newDetails)
            StatsTracker.TrackSingleAction(LorviLinActions.PPTTemplateRenamed)
            RaiseEvent CommandProcessed()
        End Sub
    End Class
End Namespace
