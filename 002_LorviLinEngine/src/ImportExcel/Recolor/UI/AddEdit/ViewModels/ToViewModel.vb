' Defines the options for the destination side of a recolor action as shared instances, so choice
' lists and selections compare by reference. Fonts get a list without transparency.
Namespace ImportExcel.Recolor.UI.AddEdit.ViewModels
Public Class ToViewModel

    Public Shared ReadOnly ToColor As New ToViewModel(ToEnum.Color)
    Public Shared ReadOnly ToTransparent As New ToViewModel(ToEnum.Transparent)
    Public Shared ReadOnly DoNothing As New ToViewModel(ToEnum.DoNothing)

    ''' <summary>
    ''' Both lists hold the same shared objects, so an option selected from one list is also found
    ''' in the other.
    ''' </summary>
    Public Shared ReadOnly AllChoices As New List(Of ToViewModel) From {ToColor, ToTransparent, DoNothing}
    Public Shared ReadOnly FontChoices As New List(Of ToViewModel) From {ToColor, DoNothing}

    Public Sub New([option] As ToEnum?)
        Me._Option = [option]
    End Sub

    Public ReadOnly Property [Option] As ToEnum

    ''' <summary>
    ''' True only for the Color option.
    ''' </summary>
    Public ReadOnly Property ColorDestination As Boolean
        Get
            Return [Option] = ToEnum.Color
        End Get
    End Property

    ''' <summary>
    ''' Localized label for the option; an unknown value throws.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Select Case [Option]
                Case ToEnum.Color
                    Return LorviLin.Common.Language.Messages.Instance.Common.Settings.Exportoptions.Recolor.AddEdit.ToColor
                Case ToEnum.Transparent
                    Return LorviLin.Common.Language.Messages.Instance.Common.Settings.Exportoptions.Recolor.AddEdit.ToTransparent
                Case ToEnum.DoNothing
                    Return LorviLin.Common.Language.Messages.Instance.Common.Settings.Exportoptions.Recolor.AddEdit.DoNothing
                Case Else
                    Throw New System.ComponentModel.InvalidEnumArgumentException("Option")
            End Select
        End Get
    End Property
End Class
End Namespace
