' Identifies the title slide for this TOC variant by its layout name.
Namespace PowerpointToolbox.TOCV3.CustomAlgo
    Public Class ElbeTroSlideDAL
        Inherits SlideDAL

        Public Sub New(presentationAsTocItem As IPresentationAsTocItem)
            MyBase.New(presentationAsTocItem)
        End Sub

        ''' <summary>
        ''' Only a layout named exactly "Couverture" counts as the title slide.
        ''' </summary>
        Public Overrides Function IsSlideTitleSlide(slide As Microsoft.Office.Interop.PowerPoint.Slide) As Boolean
            Return slide.CustomLayout.Name = "Couverture"
        End Function
    End Class
End Namespace
