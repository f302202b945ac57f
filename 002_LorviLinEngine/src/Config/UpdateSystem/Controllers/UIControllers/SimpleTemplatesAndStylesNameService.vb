' Returns a fixed templates-and-styles name given at construction, with no prompting or
' validation.
Namespace Config.UpdateSystem.Controllers.UIControllers
    Public Class SimpleTemplatesAndStylesNameService
        Implements Interfaces.ITemplatesAndStylesNameService

        Private ReadOnly _name As String

        Public Sub New(name As String)
            _name = name
        End Sub

        Public Function GetTemplatesAndStylesName() As String Implements Interfaces.ITemplatesAndStylesNameService.GetTemplatesAndStylesName
            Return _name
        End Function
    End Class
End Namespace
