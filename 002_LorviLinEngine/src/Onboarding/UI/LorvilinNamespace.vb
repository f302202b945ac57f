' Holds a single string value that is set once in the constructor.
Namespace Onboarding.UI
    Public Class LorvilinNamespace
        Public ReadOnly Value As String

        Public Sub New(value As String)
            Me.Value = value
        End Sub
    End Class
End Namespace
