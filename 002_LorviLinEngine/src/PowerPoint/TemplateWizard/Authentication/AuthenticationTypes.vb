' Two authentication enums marked with SerializedIn for wizardConfiguration.json; the general one
' adds UserImpersonation to the None and Ntlm choices of the basic one.
Imports LorviLin.Common.Attributes

Namespace PowerPoint.TemplateWizard.Authentication
    <Serializable(), SerializedIn("Configuration", Method.Add, "wizardConfiguration.json")>
    Public Enum BasicAuthenticationTypes
        [None]
        Ntlm
    End Enum

    <Serializable(), SerializedIn("Configuration", Method.Add, "wizardConfiguration.json")>
    Public Enum AuthenticationTypes
        [None]
        Ntlm
        UserImpersonation
    End Enum
End Namespace
