' Footnote tab of the presentation options window, hosting a small state machine that switches
' between a Normal and a Picking state. NavigateTo deactivates the current state, builds a fresh
' state object wired back to itself, and activates it. The CurrentState change notification lets
' the view swap content. Loading the tab builds a preview if needed, raises Selected, and enters
' Normal. Unloading deactivates whatever state is current.
Option Explicit On
Option Strict On

Imports System.Windows.Input
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.Footnotes
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.TOCV3.UI.UserLevelEdition
    Friend Class FootnoteTabViewModel
        Inherits NotifyPropertyChangedBase
        Implements IPresentationOptionsTabViewModel

        Private ReadOnly _application As Application

        Public Sub New(application As Application)
            _application = application
        End Sub

        ''' <summary>
        ''' Every navigation creates a new instance, so re-entering Normal rereads the options and
        ''' rebuilds the preview. An enum value not listed leaves CurrentState unchanged, and that
        ''' state is activated again right after being deactivated.
        ''' </summary>
        Private Sub NavigateTo(state As FootnoteTabViewModelState.State)
            ' The null-conditional call covers the first navigation, when no state exists yet.
            CurrentState?.Deactivate()
            Select Case state
                Case FootnoteTabViewModelState.State.Normal
                    CurrentState = New FootnoteNormalViewModel(_application, AddressOf NavigateTo)
                Case FootnoteTabViewModelState.State.Picking
                    CurrentState = New FootnotePickingViewModel(_application, AddressOf NavigateTo)
            End Select
            CurrentState.Activate()
        End Sub

        Public ReadOnly Property OnLoadedCommand As ICommand = New ActionCommand(Sub(parameter) OnLoaded(), True)

        Private Sub OnLoaded()
            Dim presentation = _application.ActivePresentation
            ' When the presentation lacks this tag, a preview is built here and its bytes are
            ' discarded. The Normal state created below builds its own preview in its constructor.
            If Not presentation.Tags.HasTag("LORVILINFOOTNOTEPREVIEW") Then
                FootnotePreview.TryBuildPreviewOnFirstSlide(presentation)
            End If
            RaiseEvent Selected()
            NavigateTo(FootnoteTabViewModelState.State.Normal)
        End Sub

        Public ReadOnly Property OnUnloadedCommand As ICommand = New ActionCommand(Sub(parameter) OnUnloaded(), True)

        Private Sub OnUnloaded()
            ' Deactivating here removes the Picking state's selection handler and Escape hook when
            ' the tab unloads. It relies on OnLoaded having already set a state.
            CurrentState.Deactivate()
        End Sub

        Public ReadOnly Property Header As String Implements IPresentationOptionsTabViewModel.Header
            Get
                Return Language.Messages.Instance.Footnote.Tab.Title
            End Get
        End Property

        Public ReadOnly Property IconKey As String Implements IPresentationOptionsTabViewModel.IconKey
            Get
                Return "FootnoteIconViewbox"
            End Get
        End Property

        Public Event Selected()

        Public Property CurrentState As FootnoteTabViewModelState
            Get
                Return _currentState
            End Get
            Private Set(value As FootnoteTabViewModelState)
                _currentState = value
                NotifyPropertyChanged()
            End Set
        End Property
        Private _currentState As FootnoteTabViewModelState

    End Class

End Namespace
