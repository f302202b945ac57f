' Wraps an input for views, and HasMembers is computed once and is false when Members is Nothing
' or empty.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Namespace PowerPoint.Templates.DynamicTemplates.Creator.ViewModels
    Public Class TextVariableViewModel

        Public ReadOnly Property TextVariable As InputDTO
        Public ReadOnly Property HasMembers As Boolean

        Public Sub New(textVariable As InputDTO)
            Me.TextVariable = textVariable
            Me.HasMembers = textVariable.Members IsNot Nothing AndAlso textVariable.Members.Any()
        End Sub
    End Class
End Namespace
