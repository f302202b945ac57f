' Late-bound wrapper that reads a layout's name, size, slide master and guides from any object
' exposing those members, as it is used with CustomLayout.
Namespace PowerPoint.Studio.InsertGuides

    Friend Class LayoutLikeObject

        ReadOnly _layout As Object

        Public Sub New(layout As Object)
            _layout = layout
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _layout.Name
            End Get
        End Property

        Public ReadOnly Property Height As Double
            Get
                Return _layout.Height
            End Get
        End Property

        Public ReadOnly Property Width As Double
            Get
                Return _layout.Width
            End Get
        End Property

        Public ReadOnly Property SlideMaster As Microsoft.Office.Interop.PowerPoint.Master
            Get
                ' Design is cast to the interop type so SlideMaster comes back as a typed Master.
                Return CType(_layout.Design, Microsoft.Office.Interop.PowerPoint.Design).SlideMaster
            End Get
        End Property

        Public ReadOnly Property Guides As GuidesLikeObject
            Get
                ' A new GuidesLikeObject is built on each read around the object's current Guides
                ' collection.
                Return New GuidesLikeObject(_layout.Guides)
            End Get
        End Property

    End Class

End Namespace
