' Represents a table-of-contents slide as a tree item. It reuses the slide constructor, then names
' itself from its index and sets its type to TocSlide.
Imports LorviLin.Common.Language.Messages.PowerPoint
Namespace PowerpointToolbox.TOCV3
    Public Class TocSlide
        Inherits SlideAsTocItem
        Public ReadOnly Index As Integer

        Private Shared Function GetName(ind As Integer) As String
            ' Index 1 gives the plain TOC name. Index 2 gives that name followed by " 2".
            Return If(ind = 1, Toc.TocName, Toc.TocName & " " & ind)
        End Function

        Public Sub New(slideIndex As Integer, ind As Integer, sliID As Integer)
            MyBase.New(slideIndex, sliID)
            currentSlideIndex = slideIndex
            Index = ind
            Name = GetName(ind)
            Type = TocItemType.TocSlide
        End Sub
        ''' <summary>
        ''' Each read returns a new empty list and writes are dropped, so a TOC slide never exposes
        ''' children. The list set by the base constructor is discarded.
        ''' </summary>
        Public Overrides Property Children As List(Of Tools.UI.CustomTreeView.Item)
            Get
                Return New List(Of Tools.UI.CustomTreeView.Item)
            End Get
            Set
            End Set
        End Property

    End Class
End Namespace
