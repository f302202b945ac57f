' View model for the agenda wizard step that applies a design to the active presentation's agenda.
' The design comes from either a selected preset or another open presentation, depending on
' ApplyOpenPresentationDesign. Apply runs in order: it asks for confirmation when an agenda
' already exists, checks that the source is reachable, applies the design, then either refreshes
' the existing TOC or inserts a global TOC slide. It then copies the design onto all TOC divider
' layouts and raises DesignApplied. The open-presentation list is loaded lazily on first read and
' reloaded through LoadOpenPresentations, whose setter keeps the selection and the toggle
' consistent.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Windows.Input
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.TOCV3.TocLayoutsPreparationForEdition
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.UserLevelEdition.Dialogs
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.UserLevelEdition.Dialogs.Agenda
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.UserLevelEdition.Dialogs.UpdateToc
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Helper
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Error
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Message

Namespace PowerPoint.TOCV3.UI.AgendaWizard
    Public Class AgendaDesignApplierViewModel
        Inherits NotifyPropertyChangedBase
        ''' <summary>
        ''' Only used as the third argument of ApplyCommand's ActionCommand.
        ''' </summary>
        Private Const Language_Lorvilin_TOC_AgendaWizard_applyDesignTemplate As String = "Agenda: Apply Design"
        
        Private ReadOnly _openPresentationsRetriever As OpenPresentationsRetriever
        ''' <summary>
        ''' The first Get finds the field Nothing and calls LoadOpenPresentations, which assigns
        ''' through the private setter. Later reads return the cached list until
        ''' LoadOpenPresentations is called again.
        ''' </summary>
        Public Property OpenPresentations As List(Of AgendaDesignSourceViewModel)
            Get
                If _openPresentations Is Nothing Then
                    LoadOpenPresentations()
                End If
                Return _openPresentations
            End Get
            Private Set(value As List(Of AgendaDesignSourceViewModel))
                _openPresentations = value
                NotifyPropertyChanged()
                ' An empty list switches the open-presentation option off, so GetAgendaSource
                ' falls back to the presets. A non-empty list with no current selection selects
                ' its first entry, and an existing selection is left as it is.
                If Not _openPresentations.Any() Then
                    ApplyOpenPresentationDesign = False
                ElseIf SelectedOpenPresentation Is Nothing Then
                    SelectFirstOpenPresentation()
                End If
            End Set
        End Property
        Private _openPresentations As List(Of AgendaDesignSourceViewModel)

        ''' <summary>
        ''' Reads through the OpenPresentations getter, but it is called from the setter after the
        ''' field is assigned, so the getter returns the new list without reloading.
        ''' </summary>
        Private Sub SelectFirstOpenPresentation()
            SelectedOpenPresentation = OpenPresentations.FirstOrDefault()
        End Sub

        Public Property SelectedOpenPresentation As AgendaDesignSourceViewModel
            Get
                Return _selectedOpenPresentation
            End Get
            Set(value As AgendaDesignSourceViewModel)
                _selectedOpenPresentation = value
                NotifyPropertyChanged()
            End Set
        End Property
        Private _selectedOpenPresentation As AgendaDesignSourceViewModel

        Public Property Presets As List(Of PreviewableAgendaDesignSourceViewModel)

        ''' <summary>
        ''' The first preset whose IsSelected is True. It is Nothing when no preset is flagged.
        ''' </summary>
        Private ReadOnly Property SelectedSource As PreviewableAgendaDesignSourceViewModel
            Get
                Return Presets.FirstOrDefault(Function(p) p.IsSelected.Is(True))
            End Get
        End Property

        ''' <summary>
        ''' Decides the source in GetAgendaSource: True uses SelectedOpenPresentation, False uses
        ''' the flagged preset.
        ''' </summary>
        Public Property ApplyOpenPresentationDesign As Boolean
            Get
                Return _applyOpenPresentationDesign
            End Get
            Set(value As Boolean)
                _applyOpenPresentationDesign = value
                NotifyPropertyChanged()
            End Set
        End Property
        Private _applyOpenPresentationDesign As Boolean

        ''' <summary>
        ''' The command parameter is ignored; every execution runs Apply.
        ''' </summary>
        Public Property ApplyCommand As ICommand = New ActionCommand(Sub(parameter) Apply(), True, Language_Lorvilin_TOC_AgendaWizard_applyDesignTemplate)

        Private ReadOnly _application As Application
        Private ReadOnly _presentationAsTocItemProvider As IPresentationAsTocItemProvider

        ''' <summary>
        ''' Raised only at the very end of Apply. It is not raised when the user declines
        ''' confirmation or the source is unreachable.
        ''' </summary>
        Public Event DesignApplied As Action

        ''' <summary>
        ''' Preselects the first preset reporting IsPresetCurrentlyInUse. If none does, no preset is
        ''' flagged and SelectedSource stays Nothing until the view flags one.
        ''' </summary>
        Public Sub New(presets As List(Of PreviewableAgendaDesignSourceViewModel), openPresentationsRetriever As OpenPresentationsRetriever, application As Application, presentationAsTocItemProvider As IPresentationAsTocItemProvider)
            _application = application
            Me.Presets = presets
            _openPresentationsRetriever = openPresentationsRetriever
            _presentationAsTocItemProvider = presentationAsTocItemProvider

            Dim defaultSelectedPreset As PreviewableAgendaDesignSourceViewModel = Me.Presets.FirstOrDefault(Function(designSource) designSource.IsPresetCurrentlyInUse)
            If defaultSelectedPreset IsNot Nothing Then
                defaultSelectedPreset.IsSelected = True
            End If
        End Sub

        Private Sub Apply()
            Dim presentation As Presentation = _application.TryGetActivePresentation()
            ' Captured before the design is applied and reused below to choose between refreshing
            ' the existing agenda and inserting a new global TOC slide.
            Dim isAgendaAlreadySetUp = presentation.IsAgendaSetUp()
            ' Declining the warning leaves the presentation untouched.
            If isAgendaAlreadySetUp AndAlso Not AskForConfirmation() Then
                Exit Sub
            End If

            Dim agendaDesignSource As IAgendaDesignSource = GetAgendaSource()
            ' An unreachable source shows a modal error and stops before anything in the
            ' presentation is changed.
            If Not agendaDesignSource.IsReachable() Then
                Dim errorWindow = New ErrorWindow(Language.Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.CouldNotSetUpAgenda, Language.Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.SourcePresentationIsUnreachable)
                errorWindow.SaferShowDialogWithOwner()
                Exit Sub
            End If

            ' The active presentation is wrapped as a TOC item and handed to the source, which
            ' applies its design onto it.
            Dim presentationAsItems As IPresentationAsTocItem = _presentationAsTocItemProvider.GetPresentationAsTocItem(presentation)
            agendaDesignSource.ApplyAgendaDesign(presentationAsItems)
            
            Dim tocController = TocControllerProvider.GetActiveController(presentation)
            ' With no prior agenda, a presentation without slides gets neither a refresh nor a new
            ' TOC slide. The title and TOC layouts are only assigned when the TOC options carry a
            ' non-empty slide title.
            If isAgendaAlreadySetUp Then
                tocController.RefreshToc(forceUpdate:=True)
            ElseIf tocController.Toc.Pres.HasSlides() Then
                If Not String.IsNullOrEmpty(tocController.Toc.tocOptions.TocSlidesOptions.SlideTitle) Then
                    LayoutHelper.AssignTitleSlideAndGlobalTocSlideLayouts(tocController.Toc)
                End If
                tocController.InsertGlobalTocSlide(2, True)
            End If
            ' Runs in every branch, including when no TOC slide was inserted.
            RemoveNonTocShapesAndCopyDesignOnAllTocLayouts(tocController)

            RaiseEvent DesignApplied()
        End Sub

        ''' <summary>
        ''' The copier and its layout retriever are both built over the same Toc of the active
        ''' controller.
        ''' </summary>
        Private Shared Sub RemoveNonTocShapesAndCopyDesignOnAllTocLayouts(tocController As TocController)
            Dim tocLayoutDesignCopier As TocLayoutDesignCopier = New TocLayoutDesignCopier(tocController.Toc, New LayoutTypeToContentAndTocLayoutsRetriever(tocController.Toc))
            tocLayoutDesignCopier.CopyAllDividerLayoutsDesign(tocController)
        End Sub

        Private Function GetAgendaSource() As IAgendaDesignSource
            If ApplyOpenPresentationDesign Then
                ' The open-presentation view model is returned through the IAgendaDesignSource
                ' interface, so both branches give the caller the same type.
                Dim openPresentationSource As IAgendaDesignSource = SelectedOpenPresentation
                Return openPresentationSource
            Else
                Return SelectedSource
            End If
        End Function

        ''' <summary>
        ''' Resolves the prompt service from the Ninject kernel. Only UserChoices.Confirmation
        ''' counts as consent, and any other choice returns False.
        ''' </summary>
        Private Shared Function AskForConfirmation() As Boolean
            Dim dialog As IUserPromptService = NinjectKernel.Get(Of IUserPromptService)()
            Dim userChoice As UserChoices = dialog.Warn(New Warnings.UserWarningParameters(Language.Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.ConfirmationWindow.Title,
                                                                                           Language.Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.ConfirmationWindow.Description).WithCustomConfirmButtonText(Language.Messages.Common2.Apply))
            Return userChoice = UserChoices.Confirmation
        End Function

        ''' <summary>
        ''' Public so the view can refresh the list. Assigning through the setter raises the change
        ''' notification and reapplies the selection rules.
        ''' </summary>
        Public Sub LoadOpenPresentations()
            OpenPresentations = _openPresentationsRetriever.GetOpenPresentations()
        End Sub
    End Class
End Namespace
