' Data contract that adds shape id, shape name, group id and group index to VisualScreenshotData.
Imports System.Runtime.Serialization

Namespace PowerBi.Model

    <DataContract>
    Class InsertedVisual
        Inherits VisualScreenshotData

        <DataMember>
        Public Property ShapeId() As Integer
        <DataMember>
        Public Property ShapeName() As String
        <DataMember>
        Public Property GroupId() As Integer
        <DataMember>
        Public Property GroupIndex() As Integer

#Region "Constructors"

        ''' <summary>
        ''' Protected, so only derived classes such as InsertedVisualWithThumbnail can create
        ''' instances, either empty or from an existing VisualScreenshotData.
        ''' </summary>
        Protected Sub New()

        End Sub

        ''' <summary>
        ''' Hands the given visual to the base constructor. These four properties are not set here
        ''' and keep their defaults.
        ''' </summary>
        Protected Sub New(visual As VisualScreenshotData)
            MyBase.New(visual)
        End Sub

#End Region

    End Class

End Namespace
