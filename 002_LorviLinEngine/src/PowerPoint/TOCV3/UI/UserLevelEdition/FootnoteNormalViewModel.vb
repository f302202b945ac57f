' Normal state of the footnote tab, showing a preview image of footnotes on the first slide and
' the multiline (line break) option. At construction it reads the active presentation's footnote
' options once and builds the preview bytes. Toggling LineBreak writes the options back and
' rebuilds the preview. PickFootnoteShapeCommand hands control to the Picking state through the
' owner's navigation delegate.
Option Explicit On
Option Strict On

Imports System.Windows.Input
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.Footnotes
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.TOCV3.UI.UserLevelEdition
    Public Class FootnoteNormalViewModel
        Inherits FootnoteTabViewModelState

        Private ReadOnly _application As Application
        Private ReadOnly _presentationFootnotesOptions As FootnoteOptions.PresentationFootnotesOptions

        ''' <summary>
        ''' The delegate belongs to the owning tab, which deactivates this state and creates a new
        ''' Picking state.
        ''' </summary>
        Public ReadOnly Property PickFootnoteShapeCommand As ICommand = New ActionCommand(Sub(parameter) NavigateTo(State.Picking), True)

        Public Sub New(application As Application, navigateTo As NavigateToDelegate)
            MyBase.New(navigateTo)
            _application = application
            ' The options object read here is the one LineBreak mutates and saves, so it is not
            ' reread for later toggles within this state.
            _presentationFootnotesOptions = FootnoteOptions.GetFootnoteOptions(application.ActivePresentation)
            Preview = FootnotePreview.TryBuildPreviewOnFirstSlide(_application.ActivePresentation)
        End Sub

        Public Property Preview As Byte()
            Get
                Return _preview
            End Get
            Private Set(value As Byte())
                _preview = value
                NotifyPropertyChanged()
            End Set
        End Property
        Private _preview As Byte()

        ''' <summary>
        ''' Fixed 400 by 400 bounds exposed for the preview display.
        ''' </summary>
        Public ReadOnly Property MaxHeight As Double = 400

        Public ReadOnly Property MaxWidth As Double = 400

        ''' <summary>
        ''' Re-raises the Preview notification so a bound view reads the bytes again when this state
        ''' becomes active.
        ''' </summary>
        Public Overrides Sub Activate()
            NotifyPropertyChanged("Preview")
        End Sub

        ''' <summary>
        ''' Nothing to release, because this state attaches no handlers or hooks.
        ''' </summary>
        Public Overrides Sub Deactivate()
        End Sub

        Public Property LineBreak As Boolean
            Get
                Return _presentationFootnotesOptions.Multiline
            End Get
            Set(value As Boolean)
                ' The options are saved before the preview is rebuilt, so the new preview reflects
                ' the changed line-break setting.
                _presentationFootnotesOptions.Multiline = value
                FootnoteOptions.SetFootnoteOptions(_application.ActivePresentation, _presentationFootnotesOptions)
                Preview = FootnotePreview.TryBuildPreviewOnFirstSlide(_application.ActivePresentation)
                NotifyPropertyChanged()
            End Set
        End Property

    End Class
End Namespace
