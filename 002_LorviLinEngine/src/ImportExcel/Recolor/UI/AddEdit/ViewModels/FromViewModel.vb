Namespace ImportExcel.Recolor.UI.AddEdit.ViewModels
''' <summary>What a recolor action starts from: one colour, or all the colours left.</summary>
Public Class FromViewModel

    Public Shared ReadOnly FromColor As New FromViewModel(True)
    Public Shared ReadOnly FromAllRemaining As New FromViewModel(False)

    Public Shared ReadOnly Choices As New List(Of FromViewModel) From {FromColor, FromAllRemaining}

    Private Sub New(color As Boolean)
        Me.Color = color
    End Sub

    ''' <summary>True when the action starts from a colour the user picks.</summary>
    Public ReadOnly Property Color As Boolean

    Public ReadOnly Property Name As String
        Get
            With LorviLin.Common.Language.Messages.Instance.Common.Settings.Exportoptions.Recolor.AddEdit
                Return If(Color, .Color, .AllRemaining)
            End With
        End Get
    End Property
End Class
End Namespace
