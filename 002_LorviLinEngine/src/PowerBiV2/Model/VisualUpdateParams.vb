' Request for updating a visual. It carries the visual's tag and shape data plus the key, the
' changes and the slicer type to edit.
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.PowerBiV2.Model.Tag

Namespace PowerBiV2.Model
    <Serializable>
    <SerializedIn("Exchanges with TypeScript", Method.Both, "")>
    Public Class VisualUpdateParams
        Inherits PowerBiTagWithShapeInfos

        ''' <summary>
        ''' Newtonsoft uses this empty constructor, then sets properties, inherited ones included,
        ''' from the JSON.
        ''' </summary>
        <Newtonsoft.Json.JsonConstructor>
        Public Sub New()
        End Sub

        Public Property VisualKey As String
        Public Property Changes As Object
        Public Property EditSlicerType As SlicerType
    End Class
End Namespace
