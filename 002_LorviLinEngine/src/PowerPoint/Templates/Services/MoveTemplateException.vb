' Exception for a failed template move, whose message is built from a localized format string.
Imports LorviLin.Common.Language

Namespace PowerPoint.Templates.Services
    Public Class MoveTemplateException
        Inherits Exception

        Public Sub New(message As String, templateName As String, sourceRepositoryName As String, destinationRepositoryName As String)
            MyBase.New(BuildMessage(message, templateName, sourceRepositoryName, destinationRepositoryName))
        End Sub

        Private Shared Function BuildMessage(message As String, templateName As String, sourceRepositoryName As String, destinationRepositoryName As String) As String
            ' The format receives the template name, the source and destination repository names,
            ' and then the failure reason, as placeholders 0 to 3.
            Return String.Format(Messages.PowerPoint.TemplateManager.MoveFailed, templateName, sourceRepositoryName, destinationRepositoryName, message)
        End Function
    End Class
End Namespace
