' Base for editors that open a template file in PowerPoint and control how it is saved and closed.
' OpenPotx opens the presentation, makes sure it carries this template's ID, and hooks
' PowerPoint's application-wide save and close events. Before each save of that presentation, the
' template is backed up, empty decks and broken footers block the save, and the change handler is
' told templates are out of date. On close, the hooks are removed and EditorDeprecated is raised.
' Subclasses supply the after-save reaction.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.PowerPoint.Toc
Imports LorviLin.Engine.PowerPoint.TOCV3
Imports LorviLin.Engine.PowerPoint.TOCV3.Helper
Imports LorviLin.Engine.PowerPoint.TOCV3.UI
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.Powerpoint
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Error
Imports LorviLin.PowerpointToolbox.Templates

Namespace PowerPoint.Templates

    Partial Public MustInherit Class BaseTemplateEditor
        Implements ITriggersTemplatesAndStylesChange

        ''' <summary>
        ''' Set by OpenPotx. Until then, IsCurrentPresentation matches no opened presentation.
        ''' </summary>
        Protected Property Presentation As Presentation

        ''' <summary>
        ''' Raised when this editor's presentation closes, after its PowerPoint hooks are already
        ''' gone.
        ''' </summary>
        Public Event EditorDeprecated(editor As BaseTemplateEditor)

        Protected ReadOnly Template As Template

        Private ReadOnly _templateBackupFactory As ITemplateBackupFactory

        Public ReadOnly Property TemplatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler Implements ITriggersTemplatesAndStylesChange.TemplatesAndStylesChangeHandler

        Public Sub New(template As Template, changeHandler As ITemplatesAndStylesChangeHandler, templateBackupFactory As ITemplateBackupFactory)
            Me.Template = template
            Me._templateBackupFactory = templateBackupFactory
            TemplatesAndStylesChangeHandler = changeHandler

        End Sub

        Private Sub OnPresentationBeforeSave(presentationToSave As Presentation, ByRef cancel As Boolean)
            Try
                ' PowerPoint raises this for every presentation being saved; saves of any other
                ' presentation pass through untouched.
                If (Not IsCurrentPresentation(presentationToSave)) Then
                    Return
                End If

                ' This runs before the checks below, so a backup is requested even for a save that
                ' they then cancel.
                BackupTemplate()

                ' Setting cancel to True makes PowerPoint abandon the save, so an empty
                ' presentation is never saved as a template.
                If presentationToSave.Slides.Count = 0 Then
                    Dim errorWindow = New ErrorWindow(Language.Messages.PowerPoint.TemplateManager.CouldNotSaveTemplate, Language.Messages.PowerPoint.EmptyPresentation)
                    errorWindow.SaferShowDialogWithOwner()
                    cancel = True
                    Return
                End If

                Dim presentationAsTocItemProvider = New PresentationAsTocItemProvider
                Dim presentationTocItem = presentationAsTocItemProvider.GetPresentationAsTocItem(Me.Presentation)
                Dim footerWrapper = TocController.BuildFooterWrapperFromPresentation(Presentation, NinjectKernel.Get(Of IToasterDisplayer)())
                ' Broken footers also cancel the save. The dialog offers a Repair action that
                ' opens the footers tab of the presentation options.
                If footerWrapper.FootersAreBroken(presentationTocItem) Then
                    Dim footerError = New ErrorWithActionViewModel(Language.Messages.PowerPoint.Toc.Footers.FooterError, Language.Messages.PowerPoint.Toc.Footers.PleaseRepairFooters, AddressOf FooterRepairHelper.ShowPresentationOptionsFootersTab, Language.Messages.PowerPoint.Toc.Footers.Repair)
                    Dim footerWindow = New ErrorWindow(footerError)
                    footerWindow.SaferShowDialogWithOwner()
                    cancel = True
                    Return
                End If

                ' Agenda storage layouts are hidden only when this presentation's options pane is
                ' not open.
                If (Not PresentationOptionsPaneHostForm.IsPaneOpenForPresentation(presentationToSave)) Then
                    AgendaMasterVisibilityUpdater.HideAgendaStorageLayouts(presentationToSave)
                End If

                TemplatesAndStylesChangeHandler.SignalPowerPointTemplatesOutOfDate()
                ' Only once every check has passed are listeners told templates are out of date
                ' and the extra colors cleared from the file about to be saved.
                presentationToSave.ExtraColors.Clear()
            Catch ex As Exception
                Engine.Instance.HandleException(ex, "template edition", True)
            End Try
        End Sub

        Private Sub BackupTemplate()
            Dim up = _templateBackupFactory.Create(Template)
            up.CreateBackupIfNotExists()
        End Sub

        Private Sub OnPresentationClosed(savedPresentation As Presentation)
            Try
                If (Not IsCurrentPresentation(savedPresentation)) Then
                    Return
                End If

                ' The hooks are removed first, so no further PowerPoint event reaches this editor
                ' while listeners react to EditorDeprecated.
                RemoveHandlers()
                RaiseEvent EditorDeprecated(Me)
                TemplatesAndStylesChangeHandler.DispatchEventIfNeeded()
            Catch ex As Exception
                Engine.Instance.HandleException(ex, "template edition", True)
            End Try
        End Sub

        ''' <summary>
        ''' Follows the saves and the closing of the presentations PowerPoint handles; each handler
        ''' acts only on the presentation this editor opened.
        ''' </summary>
        Private Sub AddHandlers()
            Dim application = Engine.PowerPoint.Application
            AddHandler application.PresentationBeforeSave, AddressOf OnPresentationBeforeSave
            AddHandler application.PresentationSave, AddressOf OnPresentationSaved
            AddHandler application.PresentationClose, AddressOf OnPresentationClosed
        End Sub

        ''' <summary>
        ''' Called by OnPresentationClosed, and by OpenPotx just before AddHandlers. It removes the
        ''' same method references that AddHandlers subscribed.
        ''' </summary>
        Private Sub RemoveHandlers()
            Dim application = Engine.PowerPoint.Application
            RemoveHandler application.PresentationBeforeSave, AddressOf OnPresentationBeforeSave
            RemoveHandler application.PresentationSave, AddressOf OnPresentationSaved
            RemoveHandler application.PresentationClose, AddressOf OnPresentationClosed
        End Sub

        Protected Function IsCurrentPresentation(other As Presentation) As Boolean
            ' Uses reference identity on the property's backing field. While it is Nothing, only
            ' Nothing matches.
            Return _Presentation Is other
        End Function

        ''' <summary>
        ''' AddHandlers wires this to PowerPoint's after-save event with no presentation check. An
        ''' override therefore receives saves of every presentation and must filter with
        ''' IsCurrentPresentation.
        ''' </summary>
        Protected MustOverride Sub OnPresentationSaved(presentationToSave As Presentation)

        Public Overloads Overridable Sub OpenPotx(potxPath As String)
            Dim presentationHelper = New PresentationHelper(Engine.PowerPoint.Application)
            Presentation = presentationHelper.EnsurePresentationIsOpen(potxPath)
            EnsureIdIsCorrectInTags()

            ' Remove and add handler in case the presentation was already open. 
            ' In this case, select the first slide as the editor do not need to track slide selection change
            Presentation.TryActivate(0)
            RemoveHandlers()
            AddHandlers()
        End Sub

        Private Sub EnsureIdIsCorrectInTags()
            ' The presentation is re-tagged only when its stored template ID differs from this
            ' template's ID, so a file that already matches is not modified.
            If Template.ID = GetTemplateID(Presentation) Then
                Return
            End If

            Template.TagPresentation(Presentation)
        End Sub

        Private Shared Function GetTemplateID(pres As Presentation) As String
            Return Template.GetTemplateID(pres)
        End Function

    End Class
End Namespace
