' Defines the template wizard's exception types; TemplateWizardUserException derives from
' TemplateWizardException, so a handler for the base type also catches it.
Namespace PowerPoint.TemplateWizard
    Public Class TemplateWizardException
        Inherits Exception

        Sub New(message As String)
            MyBase.New(message)
        End Sub

        Sub New(message As String, ex As Exception)
            MyBase.New(message, ex)
        End Sub
    End Class

    Public Class TemplateWizardUserException
        Inherits TemplateWizardException
        Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
