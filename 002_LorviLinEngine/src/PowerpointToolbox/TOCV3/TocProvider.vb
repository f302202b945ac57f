Namespace PowerpointToolbox.TOCV3
    ''' <summary>
    ''' The table of contents of the active presentation, as its controller reads it from the
    ''' slides at each request, for the panes and updates that walk it (outline, cross-references).
    ''' </summary>
    Public Class TocProvider
        Implements ITocProvider

        Public ReadOnly Property Toc As ITocItem Implements ITocProvider.Toc
            Get
                Dim controller = TocControllerProvider.GetActiveController()
                controller.BuildTocContent()
                Return controller.Toc
            End Get
        End Property

        Public ReadOnly Property SubsectionsHaveSlide As Boolean Implements ITocProvider.SubsectionsHaveSlide
            Get
                Return TocControllerProvider.GetActiveController().SubSectionsHaveSlide()
            End Get
        End Property
    End Class
End Namespace
