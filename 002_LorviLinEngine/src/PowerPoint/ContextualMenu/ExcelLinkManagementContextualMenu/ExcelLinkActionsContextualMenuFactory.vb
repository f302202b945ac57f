' Decides whether the linked-shape action menu applies to a selection and builds it with the
' shared application, manager command and link breaker service. Callers are expected to ask
' CanCreateContextualMenu first. Create repeats the same check and throws ArgumentException when
' it fails, so it never returns a menu for a selection that does not qualify.
Imports System.Linq
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager
Imports LorviLin.Engine.ExcelExport.LorviLinLink.LinksBreaker
Imports LorviLin.Engine.PowerPoint
Imports LorviLin.Engine.PowerPoint.ContextualMenu
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.PowerPoint
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.ImportExcel.LorviLinLink

Namespace PowerPoint.ContextualMenu.ExcelLinkManagementContextualMenu
    Public Class ExcelLinkActionsContextualMenuFactory
        Implements IContextualMenuFactory

        Private ReadOnly _application As Application
        Private ReadOnly _openExcelLinkManagerCommand As OpenExcelLinkManagerCommand
        Private ReadOnly _linksBreakerService As ILinksBreakerService

        Public Sub New(application As Application,
                       openExcelLinkManagerCommand As OpenExcelLinkManagerCommand,
                       linksBreakerService As ILinksBreakerService)
            _application = application
            _openExcelLinkManagerCommand = openExcelLinkManagerCommand
            _linksBreakerService = linksBreakerService
        End Sub

        ''' <summary>
        ''' The check is repeated here so that a direct call with an unsuitable selection fails at
        ''' once, instead of failing later when the menu calls Single on the selection.
        ''' </summary>
        Public Function Create(selection As Selection) As IContextualMenu Implements IContextualMenuFactory.Create
            If Not CanCreateContextualMenu(selection) Then
                Throw New ArgumentException(NameOf(selection))
            End If
            Return New ExcelLinkActionsContextualMenu(selection, _application, _openExcelLinkManagerCommand, _linksBreakerService)
        End Function

        ''' <summary>
        ''' All four conditions must hold: the feature is active, the active window is in normal or
        ''' slide view, exactly one shape is selected, and that shape carries a link. AndAlso
        ''' short-circuits, so shapes.Single only runs once the count has been shown to be 1. The
        ''' shape list is read before any condition is tested.
        ''' </summary>
        Public Function CanCreateContextualMenu(selection As Selection) As Boolean Implements IContextualMenuFactory.CanCreateContextualMenu
            Dim shapes = selection.SaferSelectedShapes()
            Return FeatureManager.GetInstance().IsFeatureActive(Features.ExcelLink) _
                AndAlso selection.Application.ActiveWindow.ActualViewType.IsNormalOrSlideViewType() _
                AndAlso shapes.Count = 1 _
                AndAlso LinkStoredInformation.IsLorviLinLink(shapes.Single)
        End Function
    End Class
End Namespace
