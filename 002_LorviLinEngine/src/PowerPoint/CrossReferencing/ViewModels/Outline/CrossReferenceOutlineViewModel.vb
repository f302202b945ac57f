' Supplies the outline's root nodes for cross-referencing, taken from the active presentation's
' table of contents.
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Engine.PowerPoint.CrossReferencing.ViewModels.Outline.Nodes
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.CrossReferencing.ViewModels.Outline
    Public Class CrossReferenceOutlineViewModel
        Inherits OutlineViewModel

        Public Sub New(tocProvider As ITocProvider)
            MyBase.New(tocProvider)
        End Sub

        Public Overrides ReadOnly Property Roots As IEnumerable(Of NodeViewModel)
            Get
                Dim application = Engine.PowerPoint.Application

                ' A new tree is built on every read, and only the presentation node's children are
                ' returned. Expansion and selection survive the rebuild because nodes read them
                ' from OutlineInfo.
                Return New ActivePresentationViewModel(TocProvider.Toc, Nothing, OutlineInfo, application.ActivePresentation, False).Children
            End Get
        End Property

    End Class
End Namespace
