Imports LorviLin.Engine.LibraryV2.UI.Pane
Imports LorviLin.Engine.SearchBar
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.TaskPaneWrapper
Imports LorviLin.Engine.Tools.UI.Validation

Namespace OfficeAddin.RibbonViewModels
''' <summary>
''' The view model that's responsible for handling the behavior of the Logos tab
''' </summary>
Public Class LibraryButtonViewModel
    Implements ISearchFeature
    ''' <summary>
    ''' WithEvents routes VisibilityChanged to ChangeLibraryButtonState; assigning a new pane in
    ''' ShowLibrary moves the subscription to it.
    ''' </summary>
    Private WithEvents _libv2Pane As CustomTaskPaneCollectionWrapper
    Private _libraryButtonPressed As Boolean
    Private ReadOnly _settingsViewModelFactory As PowerPoint.Templates.UI.SettingsViewModelFactory

    ''' <summary>
    ''' Creates a new view model for Libray button in LorviLin tab
    ''' </summary>
    Public Sub New(settingsViewModelFactory As PowerPoint.Templates.UI.SettingsViewModelFactory)
        ' The "Logos Finder" search entry opens the library and then focuses its Brandfetch tab.
        SearchFeatureProperties = New SearchFeatureProperties(
            "Logos Finder",
            "LOG",
            New Action(
                Sub()
                    Me.ShowLibrary()
                    LibraryV2PaneHostForm.FocusOnBrandfetchTab()
                End Sub),
            New Requirements.RequirementsSequence())
        _settingsViewModelFactory = settingsViewModelFactory
    End Sub

    ''' <summary>
    ''' Check the presence of the Library panel
    ''' </summary>
    ''' <returns></returns>
    Public Function LibraryV2Pressed() As Boolean
        Return _libraryButtonPressed
    End Function

    ''' <summary>
    ''' Called when a user click the Logos button in the ribbon
    ''' </summary>
    Public Sub LibraryV2Button_Click()
        ' Clicks are ignored while the branding features, which the library belongs to, are inactive.
        If Not FeatureManager.GetInstance().IsFeatureActive(Features.Branding) Then Return

        ' The button toggles: show the pane when not pressed, otherwise hide it and hand focus
        ' back to PowerPoint.
        If Not _libraryButtonPressed Then
            ShowLibrary()
        Else
            _libv2Pane.Visible = False
            _libraryButtonPressed = False

            If Engine.IsPowerPoint Then
                ToolsPpt.SetFocus(Engine.PowerPoint.Application)
            End If
        End If
    End Sub

    Public Sub ShowLibrary()
        _libv2Pane = Engine.Instance.DisplayLibraryV2(_settingsViewModelFactory)
        ' When no pane is returned, the pressed state keeps its previous value.
        If _libv2Pane IsNot Nothing Then
            _libraryButtonPressed = _libv2Pane.Visible
        End If
    End Sub

    ''' <summary>
    ''' Keeps the pressed state in step with every visibility change of the pane and redraws the
    ''' ribbon toggle.
    ''' </summary>
    Private Sub ChangeLibraryButtonState(visibility As Boolean) Handles _libv2Pane.VisibilityChanged
        _libraryButtonPressed = visibility
        LorviLinRibbon.TryInvalidateRibbon()
    End Sub

    ''' <inheritdoc />
    Public Property SearchFeatureProperties As SearchFeatureProperties Implements ISearchFeature.SearchFeatureProperties
End Class
End Namespace
