Namespace PowerPoint.CrossReferencing.ViewModels.Outline.Nodes
    ''' <summary>
    ''' The active presentation in the outline; its children are the nodes of its table of
    ''' contents.
    ''' </summary>
    Public Class ActivePresentationViewModel
        Inherits NodeViewModel

        Public Sub New(toc As PowerpointToolbox.TOCV3.ITocItem, parent As NodeViewModel, outlineInfo As OutlineInfo, presentation As Microsoft.Office.Interop.PowerPoint.Presentation, isSelectable As Boolean)
            MyBase.New(presentation.Name, parent, outlineInfo, NodeIdentifier.From(presentation), isSelectable)
            QualifierBeforeName = String.Empty
            Children = CrossReferenceNodeViewModel.CreateNodes(toc, Me, outlineInfo)
        End Sub
    End Class
End Namespace
