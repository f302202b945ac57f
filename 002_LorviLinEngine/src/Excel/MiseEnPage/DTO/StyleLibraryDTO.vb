' Wraps a style library as a list of table style DTOs for JSON persistence. CreateFrom builds a
' new list by converting each theme through TableStyleDTO.CreateFrom. ToStyleLibrary hands the
' whole DTO to StyleLibrary.FromDTO.
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Serialization
Imports LorviLin.Engine.ExcelToolbox.Formatting

Namespace Excel.MiseEnPage.DTO
<Serializable()>
<SerializedIn("StyleLibraryPersistence", Method.Json, "")>
Public Class StyleLibraryDTO
    Inherits ConfigurationVersionDTO

    Public ReadOnly Property Library As List(Of TableStyleDTO)

    <Newtonsoft.Json.JsonConstructor()>
    Public Sub New(library As List(Of TableStyleDTO))
        ' Set on every construction, the JSON constructor included, before the library list is
        ' stored.
        MyBase.MinimumLorviLinVersion = "6.7.21.0"
        Me._Library = library
    End Sub

    Public Function ToStyleLibrary() As StyleLibrary
        Return StyleLibrary.FromDTO(Me)
    End Function

    Public Shared Function CreateFrom(styleLibrary As IStyleLibrary) As StyleLibraryDTO
        If styleLibrary Is Nothing Then
            Return Nothing
        End If
        Return New StyleLibraryDTO(styleLibrary.Themes.Select(Function(style) TableStyleDTO.CreateFrom(style)).ToList)
    End Function
End Class
End Namespace
