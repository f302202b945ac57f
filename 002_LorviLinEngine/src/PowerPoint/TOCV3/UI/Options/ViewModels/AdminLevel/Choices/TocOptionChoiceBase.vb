' Base for all choices: it stores the value and an optional tooltip, and leaves the label to
' subclasses through GetDisplayName.
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
    Public MustInherit Class TocOptionChoiceBase(Of T)
        Implements ITocOptionChoice(Of T)

        Protected MustOverride Function GetDisplayName() As String

        Public ReadOnly Property DisplayName As String Implements ITocOptionChoice(Of T).DisplayName
            Get
                ' Calls GetDisplayName on every read with no caching, so a label computed from
                ' Value follows any later change to Value.
                Return GetDisplayName()
            End Get
        End Property

        Public Property Value As T Implements ITocOptionChoice(Of T).Value
        Public Property Tooltip As String Implements ITocOptionChoice(Of T).Tooltip

        Public Sub New(value As T, Optional tooltip As String = Nothing)
            Me.Value = value
            Me.Tooltip = tooltip
        End Sub
    End Class
End Namespace
