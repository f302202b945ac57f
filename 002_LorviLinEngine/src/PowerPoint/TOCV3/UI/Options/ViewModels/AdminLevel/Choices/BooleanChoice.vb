' Pairs a display label with a True or False value, for options shown as a labeled two-way choice.
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
    Public Class BooleanChoice
        Inherits TocOptionChoiceWithStaticDisplayName(Of Boolean)

        Public Sub New(displayName As String, value As Boolean)
            MyBase.New(displayName, value)
        End Sub
    End Class

End Namespace
