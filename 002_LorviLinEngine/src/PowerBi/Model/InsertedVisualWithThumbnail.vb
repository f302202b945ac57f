' Adds a thumbnail string to InsertedVisual and makes both constructors public, because the base
' ones are Protected. InsertedVisualsInformation holds a list of these.
Imports System.Runtime.Serialization

Namespace PowerBi.Model

    <DataContract>
    Friend Class InsertedVisualWithThumbnail
        Inherits InsertedVisual

        <DataMember>
        Public Property Thumbnail() As String

#Region "Constructors"

        Public Sub New()

        End Sub

        Public Sub New(visual As VisualScreenshotData)
            MyBase.New(visual)
        End Sub

#End Region

    End Class

End Namespace
