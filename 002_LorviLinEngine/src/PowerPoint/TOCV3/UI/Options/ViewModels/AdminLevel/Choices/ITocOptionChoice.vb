' Contract for one selectable option entry: a read-only label, plus a settable value and tooltip.
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
    Public Interface ITocOptionChoice(Of T)
        ReadOnly Property DisplayName As String

        Property Value As T
        Property Tooltip As String
    End Interface
End Namespace
