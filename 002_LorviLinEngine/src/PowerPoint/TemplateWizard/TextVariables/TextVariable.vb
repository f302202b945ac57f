' Defines a text variable as an input built from a DTO and a content provider. It counts as valid
' only when its Id and every member name pass VariableNameValidator.IsValidName.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs

Namespace PowerPoint.TemplateWizard.TextVariables
    Public Class TextVariable
        Inherits Inputs.Input
        Implements IVariable

        Public Sub New(dto As InputDTO,
                       contentProvider As IContentProvider)
            MyBase.New(dto, contentProvider)
        End Sub

        Public ReadOnly Property IsValid As Boolean Implements IVariable.IsValid
            Get
                ' Despite its name, anyMemberIsValid is True when at least one member name fails
                ' the check. With no members, Any gives False and only Id decides validity.
                Dim anyMemberIsValid = Members.Any(Function(member) Not VariableNameValidator.IsValidName(member))
                Dim textVariableIsValid = VariableNameValidator.IsValidName(Id) AndAlso Not anyMemberIsValid
                Return textVariableIsValid
            End Get
        End Property
    End Class
End Namespace
