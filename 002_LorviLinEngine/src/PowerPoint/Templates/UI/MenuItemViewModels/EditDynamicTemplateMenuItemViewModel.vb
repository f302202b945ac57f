' Menu entry that opens one .potx file from a dynamic template's folder for editing, labelled with
' that file name. Running the command records a stats action, invokes the close-window callback,
' then looks up the template whose ID matches the name taken from the folder path. It asks the
' editor provider for that template's editor and opens the folder path combined with the file
' name. CommandProcessed is raised only after a matching template is found and OpenPotx returns.
' If no template matches, the window has still been closed but nothing else happens.
Imports System.IO
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.PowerPoint.Templates.DynamicTemplates.TemplateList
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.Templates.UI.MenuItemViewModels
    ''' <inheritdoc />
    Public Class EditDynamicTemplateMenuItemViewModel
        Implements ILeafMenuItemViewModel

        ''' <summary>
        ''' Invoked before the template lookup, so the window closes even when no matching template
        ''' is later found.
        ''' </summary>
        Private ReadOnly _closeWindowAction As Action
        ''' <summary>
        ''' Plain file name inside the template folder, used both as the visible label and as the
        ''' last part of the path handed to the editor.
        ''' </summary>
        Private ReadOnly _potxName As String
        Private ReadOnly _templateRepository As ITemplateRepository
        Private ReadOnly _dynamicTemplateEditorProvider As DynamicTemplateEditorProvider
        ''' <summary>
        ''' Serves twice: its file-or-folder name is the template ID searched for, and it is the
        ''' base directory for the .potx path.
        ''' </summary>
        Private ReadOnly _templateFolderPath As String

        ''' <inheritdoc />
        Public ReadOnly Property Command As ICommand = New ActionCommand(AddressOf EditDynamicTemplate, True, "Template Manager edit dynamic template") Implements ILeafMenuItemViewModel.Command
        ''' <inheritdoc />
        Public ReadOnly Property Label As String Implements ILeafMenuItemViewModel.Label
            Get
                Return _potxName
            End Get
        End Property

        ''' <inheritdoc />
        Public ReadOnly Property Tooltip As String = Nothing Implements ILeafMenuItemViewModel.Tooltip
        ''' <inheritdoc />
        Public ReadOnly Property IconKey As String = Nothing Implements ILeafMenuItemViewModel.IconKey
        ''' <inheritdoc />
        Public ReadOnly Property IsEnabled As Boolean = True Implements ILeafMenuItemViewModel.IsEnabled

        ''' <inheritdoc />
        Public Event CommandProcessed As ILeafMenuItemViewModel.CommandProcessedEventHandler _
            Implements ILeafMenuItemViewModel.CommandProcessed

        Private Sub EditDynamicTemplate()
            ' Tracking and closing happen before the edit is attempted, so they are recorded and
            ' done even when the lookup below finds nothing.
            StatsTracker.TrackSingleAction(LorviLinActions.PPTClickEditPOTXDynamicTemplate)
            _closeWindowAction.Invoke()
            OpenDynamicTemplateForEdition()
        End Sub

        Public Sub New(ByVal templateRepository As ITemplateRepository,
                       ByVal dynamicTemplateEditorProvider As DynamicTemplateEditorProvider,
                       ByVal templateFolderPath As String,
                       ByVal potxName As String,
                       ByVal closeWindowAction As Action)
            _closeWindowAction = closeWindowAction
            _templateFolderPath = templateFolderPath
            _potxName = potxName
            _templateRepository = templateRepository
            _dynamicTemplateEditorProvider = dynamicTemplateEditorProvider
        End Sub

        Private Sub OpenDynamicTemplateForEdition()
            ' This derived name has to equal a Template.ID in the repository exactly, or the
            ' lookup below yields Nothing.
            Dim templateID = PathHelper.GetFileOrFolderName(_templateFolderPath)
            ' Scans every template and keeps the first whose ID matches; duplicate IDs would
            ' resolve to whichever comes first.
            Dim template = _templateRepository.GetAllTemplates() _
                .FirstOrDefault(Function(t) t.ID = templateID)
            ' A missing template ends the command quietly, with no error shown and no
            ' CommandProcessed event.
            If template Is Nothing Then
                Return
            End If
            Dim editor As DynamicTemplateEditor = _dynamicTemplateEditorProvider.GetEditor(template)
            ' For example, folder "C:\Templates\abc" and name "deck.potx" combine to
            ' "C:\Templates\abc\deck.potx"; a rooted _potxName would replace the folder entirely.
            Dim potxPath = Path.Combine(_templateFolderPath, _potxName)
            editor.OpenPotx(potxPath)

            ' Raised only on the path that reached OpenPotx, so listeners are told only after an
            ' editor has opened.
            RaiseEvent CommandProcessed()
        End Sub
    End Class
End Namespace
