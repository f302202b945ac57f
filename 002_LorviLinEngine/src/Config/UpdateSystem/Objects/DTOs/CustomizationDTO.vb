Imports LorviLin.Common.Attributes

Namespace Config.UpdateSystem.Objects.DTOs

    ''' <summary>
    ''' The attribute records this class as the JSON content of .LorviLin files. The constructor
    ''' assigns every property without checks.
    ''' </summary>
    <Serializable()>
    <SerializedInAttribute("Customization", Method.Json, "Content of .LorviLin files")>
    Public Class CustomizationDTO
        Public Property ClientCode As String
        Public Property Name As String
        Public Property Version As String
        Public Property User As String
        Public Property ExportDate As Date

        Public Sub New(clientCode As String, name As String, version As String, user As String, exportDate As Date)
            Me.ClientCode = clientCode
            Me.Name = name
            Me.Version = version
            Me.User = user
            Me.ExportDate = exportDate
        End Sub
    End Class
End Namespace
