' Supplies one string: the name used for templates and styles.
Namespace Config.UpdateSystem.Controllers.Interfaces
    Public Interface ITemplatesAndStylesNameService
        Function GetTemplatesAndStylesName() As String
    End Interface
End Namespace
