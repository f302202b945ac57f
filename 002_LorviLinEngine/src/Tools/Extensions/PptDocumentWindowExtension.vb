' Reports the view type of a PowerPoint document window, treating a normal view whose second pane
' shows the slide master as slide master view. The type-level IsNormalOrSlideViewType check then
' runs on that corrected type.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions.PowerPoint

Namespace Tools.Extensions
    Public Module PptDocumentWindowExtension

        <Runtime.CompilerServices.Extension()> _
        Public Function ActualViewType(window As DocumentWindow) As PpViewType
            ' AndAlso guarantees Panes(2) is only read when the window is in normal view.
            Return If(window.ViewType = PpViewType.ppViewNormal AndAlso window.Panes(2).ViewType = PpViewType.ppViewSlideMaster,
                                    PpViewType.ppViewSlideMaster,
                                    window.ViewType)
        End Function

        <Runtime.CompilerServices.Extension()> _
        Public Function IsNormalOrSlideViewType(window As DocumentWindow) As Boolean
            Return window.ActualViewType().IsNormalOrSlideViewType()
        End Function
    End Module
End Namespace
