Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions.PowerPoint
    Public Module PpViewTypeExtension

        ''' <summary>
        ''' Checks if ViewType is normal or slide view.
        ''' </summary>
        ''' <param name="viewType">View type.</param>
        <System.Runtime.CompilerServices.Extension>
        Public Function IsNormalOrSlideViewType(viewType As PpViewType) As Boolean
            ' Every other view, such as outline, sorter or notes, returns False.
            Return viewType = PpViewType.ppViewNormal OrElse viewType = PpViewType.ppViewSlide
        End Function

        ''' <summary>
        ''' Checks if ViewType is a master view.
        ''' </summary>
        ''' <param name="viewType">View type.</param>
        <System.Runtime.CompilerServices.Extension>
        Public Function IsMasterViewType(viewType As PpViewType) As Boolean
            Select Case viewType
                ' Only these three count as master views; handout and notes masters return False.
                Case PpViewType.ppViewSlideMaster, PpViewType.ppViewTitleMaster, PpViewType.ppViewMasterThumbnails
                    Return True
            End Select
            Return False
        End Function
    End Module
End Namespace
