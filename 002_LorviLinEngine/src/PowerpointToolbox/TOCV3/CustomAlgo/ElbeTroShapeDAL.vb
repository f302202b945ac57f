Namespace PowerpointToolbox.TOCV3.CustomAlgo
    ''' <summary>
    ''' ElbeTro draws the agenda and dividers as the base algorithm does.
    ''' </summary>
    Public Class ElbeTroShapeDAL
        Inherits ShapeDAL

        Public Sub New(presentationAsTocItem As IPresentationAsTocItem)
            MyBase.New(presentationAsTocItem)
        End Sub
    End Class
End Namespace
