' View model for a wizard field whose input is a path picked through a single-file browser. The
' Browse command opens the browser, stores the chosen path in UserInput and raises a change
' notification so bindings refresh.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Input
Imports LorviLin.Engine.PowerPoint.TemplateWizard.UI.ViewModel.SelectedItemDataService
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.TemplateWizard.UI.ViewModel

    Public Class WizardFieldPathViewModel
        Inherits WizardFieldViewModel

        Private ReadOnly _defaultPath As String
        Private ReadOnly _singleFileBrowser As ISingleFileBrowser

        Public Sub New(wizardField As IWizardField,
                       defaultPath As String,
                       singleFileBrowser As ISingleFileBrowser)
            MyBase.New(wizardField)
            Me._defaultPath = defaultPath
            Me._singleFileBrowser = singleFileBrowser
            ' Assigned through the auto-property's backing field because Browse is read-only.
            _Browse = New ActionCommand(AddressOf DoBrowse, True, "Template Wizard path browse")
        End Sub

        Private Sub DoBrowse()
            ' The configured default path takes priority. The current UserInput is the start
            ' location only when the default path is Nothing. For example, with no default and
            ' UserInput "C:\a", browsing starts from "C:\a".
            Dim path = _singleFileBrowser.BrowseSinglePath(If(_defaultPath,
                                                              UserInput))


            ' A Nothing result is treated as a cancelled browse, and the existing input is kept
            ' unchanged.
            If path IsNot Nothing Then
                UserInput = path
                NotifyPropertyChanged(NameOf(UserInput))
            End If
        End Sub

        Public ReadOnly Property Browse As ICommand

    End Class

End Namespace
