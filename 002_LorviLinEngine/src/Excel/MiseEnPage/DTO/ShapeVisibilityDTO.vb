' Records whether a shape is visible, as an MsoTriState, together with an integer pattern, and
' converts that pair to and from ShapeVisibility.
Imports Microsoft.Office.Core
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.MiseEnPage.DTO
<Serializable()>
<SerializedIn("StyleLibraryPersistence", Method.Json, "")>
Public Class ShapeVisibilityDTO
    ''' <summary>
    ''' Stored as the enum member name rather than its number, while Pattern stays a plain integer.
    ''' </summary>
    <Newtonsoft.Json.JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))>
    Public Property Visible As MsoTriState

    Public Property Pattern As Integer

    <Newtonsoft.Json.JsonConstructor()>
    Public Sub New(visible As MsoTriState, pattern As Integer)
        Me.Visible = visible
        Me.Pattern = pattern
    End Sub

    Public Function ToShapeVisibility() As ShapeVisibility
        Return New ShapeVisibility(Me.Visible, Me.Pattern)
    End Function

    ''' <summary>
    ''' Nothing maps to Nothing; otherwise both values are copied unchanged.
    ''' </summary>
    Public Shared Function CreateFrom(shapeVisibility As ShapeVisibility) As ShapeVisibilityDTO
        If shapeVisibility Is Nothing Then
            Return Nothing
        End If
        Return New ShapeVisibilityDTO(shapeVisibility.Visible, shapeVisibility.Pattern)
    End Function
End Class
End Namespace
