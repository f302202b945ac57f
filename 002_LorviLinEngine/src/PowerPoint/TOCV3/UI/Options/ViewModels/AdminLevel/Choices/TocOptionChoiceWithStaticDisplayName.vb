' Base for choices whose label is fixed at construction. The given name is stored once and
' returned unchanged on every DisplayName read, whatever Value later becomes.
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
    Public MustInherit Class TocOptionChoiceWithStaticDisplayName(Of T)
        Inherits TocOptionChoiceBase(Of T)

        Private ReadOnly _displayName As String

        Protected Overrides Function GetDisplayName() As String
            Return _displayName
        End Function

        Public Sub New(displayName As String, value As T, Optional tooltip As String = Nothing)
            MyBase.New(value, tooltip)

            _displayName = displayName
        End Sub
    End Class
End Namespace
