' Reads and writes linked-slide tags on PowerPoint slides. GetLinkedSlideInformation prefers
' existing link tags and otherwise turns a slide's own library info into link info;
' TagLinkedSlides saves one shared info object onto each slide in a list.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Extensions

Namespace LibraryV2.Insert.Slides
    Friend Class LinkedSlideTagger
        Inherits SlideTagger

        Private ReadOnly _currentId As String

        Public Sub New()
            MyClass.New(Nothing)
        End Sub

        Public Sub New(ByVal currentId As String)
            _currentId = currentId
        End Sub

        ''' <summary>
        ''' Returns Nothing when the slide has no info, when its stored item id equals _currentId,
        ''' or when it is not an individual slide.
        ''' </summary>
        Public Overrides Function GetLinkedSlideInformation(ByVal slide As Slide) As LibrarySlideInfo
            Dim Info = LibrarySlideInfo.GetLinkedSlideInformation(slide)

            If Info IsNot Nothing Then
                Return Info
            End If

            Dim CurrentInfo = LibrarySlideInfo.GetInformation(slide)
            If CurrentInfo Is Nothing Then
                Return Nothing
            End If

            ' Do not Link the element itself
            Return If(CurrentInfo.StoredItemId <> _currentId AndAlso
                      CurrentInfo.IsIndividualSlide, CurrentInfo.AsLinkedSlideInfo(), Nothing)
        End Function

        Public Shared Sub TagLinkedSlides(ByVal slides As List(Of Slide), ByVal linkedSlideInformation As LibrarySlideInfo)
            Call slides.Select(Function(slide, index) (slide, index + 1)).
                ForEach(Sub(tuple As (Slide, Integer))
                            ' The same object is changed and saved for each slide, so the slides
                            ' get indices 1, 2, 3 in list order.
                            linkedSlideInformation.IndexInSlideDeck = tuple.Item2
                            linkedSlideInformation.Save(tuple.Item1)
                        End Sub)
        End Sub
    End Class
End Namespace
