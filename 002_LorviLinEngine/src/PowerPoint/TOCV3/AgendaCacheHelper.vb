' Reacts to PowerPoint view switches. Only when the user leaves a master view for a non-master
' view does it look up the presentation's TOC item through the injected provider and mark it for a
' hard refresh. Every other transition returns early.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Extensions.PowerPoint

Namespace PowerPoint.TOCV3

    Public Class AgendaCacheHelper

        Private ReadOnly _presentationAsTocItemProvider As IPresentationAsTocItemProvider

        Public Sub New(presentationAsTocItemProvider As IPresentationAsTocItemProvider)
            _presentationAsTocItemProvider = presentationAsTocItemProvider
        End Sub

        Public Sub HandlePresentationViewTypeChanged(
            presentation As Presentation,
            from As PpViewType,
            [to] As PpViewType
        )

            Dim hadOpenMaster = from.IsMasterViewType()
            Dim hasOpenMaster = [to].IsMasterViewType()

            Dim hasClosedMaster = hadOpenMaster AndAlso
                Not hasOpenMaster

            If Not hasClosedMaster Then
                Return
            End If

            ' The provider returns the controller's existing TOC when there is one, or else a
            ' fresh item, so the mark lands on whichever object it hands back.
            Dim presentationAsTocItem = _presentationAsTocItemProvider.GetPresentationAsTocItem(presentation)

            presentationAsTocItem.MarkForHardRefresh()
        End Sub
    End Class
End Namespace
