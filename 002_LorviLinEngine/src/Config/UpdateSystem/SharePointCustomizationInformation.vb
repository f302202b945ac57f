Imports LorviLin.Common.Attributes

Namespace Config.UpdateSystem
    ''' <summary>
    ''' What a customization file stored in a SharePoint library says about itself, kept in the
    ''' file's "lorvilin" field so the list of customizations can be shown without downloading them.
    ''' </summary>
    <SerializedIn("SharePoint field of .LorviLin files", Method.Json)>
    Public Class SharePointCustomizationInformation
        Public Sub New(name As String, user As String, clientCode As String, lorviLinVersion As String, exportDate As Date, containsCustomizationParts As Boolean)
            Me.Name = name
            Me.User = user
            Me.ClientCode = clientCode
            Me.LorviLinVersion = lorviLinVersion
            Me.ExportDate = exportDate
            Me.ContainsCustomizationParts = containsCustomizationParts
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property User As String
        Public ReadOnly Property ClientCode As String
        ''' <summary>The version that exported the customization, as Version.ToString writes it.</summary>
        Public ReadOnly Property LorviLinVersion As String
        Public ReadOnly Property ExportDate As Date
        Public ReadOnly Property ContainsCustomizationParts As Boolean
    End Class
End Namespace
