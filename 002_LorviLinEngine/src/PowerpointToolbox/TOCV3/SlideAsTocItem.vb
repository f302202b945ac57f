Namespace PowerpointToolbox.TOCV3
    ''' <summary>
    ''' Object that has a name and a level different from zero
    ''' </summary>
    Public Class SlideAsTocItem
        Inherits TocItem

        Public ParentSection As Section ' <=> Power point Custom object, with a zoom in it (every slide but the toc)
        Public ParentSubSection As SubSection
        Public Sub New(slideIndex As Integer, id As Integer)
            currentSlideIndex = slideIndex
            SlideId = id
            ' Both parents start as Nothing. Readers must handle a slide that has no section or
            ' subsection.
            ParentSection = Nothing
            ParentSubSection = Nothing
            Type = TocItemType.Slide
            ' Starts as an empty list rather than Nothing, so it can be iterated without a null
            ' check.
            Children = New List(Of Tools.UI.CustomTreeView.Item)
        End Sub
    End Class

    ''' <summary>
    ''' Dedicated exception for table-of-contents failures. When wrapping, the original error is
    ''' kept as the inner exception.
    ''' </summary>
    <Serializable, Common.Attributes.SerializedIn("Not serialized", Common.Attributes.Method.None, "")>
    Public Class TocException
        Inherits Exception

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, e As Exception)
            MyBase.New(message, e)
        End Sub
    End Class

End Namespace
