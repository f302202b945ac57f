' Looks up a UserPanel resource string by name in the LorviLin UI culture, creating a new
' ResourceManager on every call.
Imports LorviLin.Common.Language

Namespace WordToolbox.Template
    Public Class UserPanelResourceHelper

        Public Shared Function GetResource(resourceName As String) As String
            Dim resourceManager As New System.Resources.ResourceManager("LorviLin.Engine.UserPanel", GetType(UserPanel).Assembly)
            Return resourceManager.GetString(resourceName, LangManager.LorviLinUICulture)
        End Function
    End Class
End Namespace
