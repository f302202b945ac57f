' Pairs a fixed display label with an AgendaOnTwoColumnsChoiceValue, so the two-column agenda
' setting can be offered as a named choice.
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
    Public Class AgendaOnTwoColumnsChoice
        Inherits TocOptionChoiceWithStaticDisplayName(Of AgendaOnTwoColumnsChoiceValue)

        Public Sub New(displayName As String, value As AgendaOnTwoColumnsChoiceValue)
            MyBase.New(displayName, value)
        End Sub
    End Class
End Namespace
