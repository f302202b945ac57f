' Represents an agenda design stored in a presentation file and applies it to a target
' presentation. Applying copies the design with an AgendaCopier, wrapped so that any existing TOC
' controller of the target first loses its reminders and is reset afterwards; the ribbon is then
' refreshed. IsReachable lets callers check the source before applying.
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.TOCV3.UI
    Public Class AgendaDesignSourceViewModel
        Inherits NotifyPropertyChangedBase
        Implements IAgendaDesignSource

        Private ReadOnly _path As String

        Public ReadOnly Property Name As String Implements IAgendaDesignSource.Name
            Get
                ' The file name without extension, e.g. a path ending in Standard.pptx gives
                ' Standard, which the previewable subclass compares with preset names.
                Return _path.ToStructuredPath().FileNameWithoutExtension
            End Get
        End Property

        Sub New(path As String)
            _path = path
        End Sub

        Public Sub ApplyAgendaDesign(
                destinationPresentationAsTocItem As PowerpointToolbox.TOCV3.IPresentationAsTocItem) _
            Implements IAgendaDesignSource.ApplyAgendaDesign
            WithReminderDeletionAndControllerResetIfExists(
                Sub()
                    Dim presentationHelper = New Tools.Powerpoint.PresentationHelper(Engine.PowerPoint.Application)
                    Dim agendaCopier = New AgendaCopier(_path, Name,
                                                                                           presentationHelper,
                                                                                           Tools.NinjectHelpers.NinjectKernel.Get(
                                                                                               Of Tools.UI.WPF.Toasters.IToasterDisplayer))
                    agendaCopier.PasteTo(destinationPresentationAsTocItem)
                End Sub, destinationPresentationAsTocItem.Pres)
            ' Invalidated after the copy and the controller reset, so ribbon controls are
            ' re-queried once the agenda has changed.
            OfficeAddin.LorviLinRibbon.TryInvalidateRibbon()
        End Sub

        Public Function IsReachable() As Boolean Implements IAgendaDesignSource.IsReachable
            ' An open presentation counts as reachable even when no file exists at the path.
            Dim presentation = Engine.PowerPoint.Application.Presentations.IsOpen(_path)
            If presentation Then Return True
            Dim file = New IO.FileInfo(_path)
            Return file.Exists
        End Function

        Private Shared Sub WithReminderDeletionAndControllerResetIfExists(action As Action, destinationPresentation As Microsoft.Office.Interop.PowerPoint.Presentation)
            Dim destinationTocController = PowerpointToolbox.TOCV3.TocControllerProvider.GetExistingControllerOrNothing(destinationPresentation)
            ' Reminders are removed before copying and the controller is reset afterwards; with no
            ' existing controller both steps are skipped and only the copy runs.
            destinationTocController?.InnerDeleteAllReminders()
            action.Invoke()
            destinationTocController?.Reset()
        End Sub
    End Class
End Namespace
