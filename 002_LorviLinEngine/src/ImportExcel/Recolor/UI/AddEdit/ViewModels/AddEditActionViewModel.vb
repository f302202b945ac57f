' Backs the dialog that adds or edits one recolor action. For editing, the constructor fills the
' choice lists and maps an existing action back onto the selections and color editors. The Choice
' property does the reverse, building a RecolorAction from the current selections. Choosing a
' target limits the destination options, so fonts never offer transparency.
Namespace ImportExcel.Recolor.UI.AddEdit.ViewModels
Public Class AddEditActionViewModel
    Inherits LorviLin.Common.Wpf.NotifyPropertyChangedBase

    ''' <summary>
    ''' Rebuilt from the current selections on every read rather than stored.
    ''' </summary>
    Public ReadOnly Property Choice As RecolorAction
        Get
            ' A source option whose Color flag is false means "all remaining" and yields a Nothing
            ' source color.
            Dim noColor = Not SelectedFrom.Color
            Dim color = [To].RGB

            If SelectedTo.[Option] = ToEnum.Transparent Then
                ' A transparent destination keeps no RGB: the channels stay 0 and only the flag is
                ' set.
                color = New RGBColor With {.Transparent = True}
            End If

            ' DoNothing drops the destination entirely, and the To editor's color is then ignored.
            Return New RecolorAction() With
            {
                .ElementType = SelectedTarget.Type,
                .SourceColor = If(noColor, Nothing, New RGBColor?(From.RGB)),
                .DestColor = If(SelectedTo.[Option] = ToEnum.DoNothing, Nothing, New RGBColor?(color))
            }
        End Get
    End Property

    ''' <summary>
    ''' Passing Nothing opens the dialog in add mode with default selections; passing a value
    ''' switches to edit mode and preloads that action.
    ''' </summary>
    Public Sub New([default] As RecolorAction?)
        _FromChoices = FromViewModel.Choices
        Me.ToChoices = ToViewModel.AllChoices
        ' Creates one target per ElementType value, in enum order.
        Me._Targets = [Enum].GetValues(GetType(ElementType)).Cast(Of ElementType)().Select(Function(type) New TargetViewModel(type)).ToList()

        If [default] IsNot Nothing Then

            Me._WindowTitle = LorviLin.Common.Language.Messages.Instance.Common.Settings.Exportoptions.Recolor.AddEdit.EditTitle

            ' The target is set before the destination option, so the setter's transparency check
            ' sees no selection yet and cannot override the option restored below. Single throws
            ' if no target matches.
            Me.SelectedTarget = Targets.Single(Function(vm) vm.Type = [default].Value.ElementType)

            If [default].Value.SourceColor IsNot Nothing Then
                Me.SelectedFrom = FromViewModel.FromColor
            Else
                Me.SelectedFrom = FromViewModel.FromAllRemaining
            End If

            ' The color editor receives the nullable source color even when the source is "all
            ' remaining", in which case it gets Nothing.
            From = New RGBViewModel([default].Value.SourceColor)

            ' A destination that is present and opaque maps to the color option, one that is
            ' present but transparent maps to the transparent option, and a missing one maps to do
            ' nothing.
            If [default].Value.DestColor IsNot Nothing AndAlso Not [default].Value.DestColor.Value.Transparent Then
                SelectedTo = ToViewModel.ToColor
            ElseIf [default].Value.DestColor IsNot Nothing AndAlso [default].Value.DestColor.Value.Transparent Then
                SelectedTo = ToViewModel.ToTransparent
            Else
                SelectedTo = ToViewModel.DoNothing
            End If

            [To] = New RGBViewModel([default].Value.DestColor)

        Else
            Me._WindowTitle = LorviLin.Common.Language.Messages.Instance.Common.Settings.Exportoptions.Recolor.AddEdit.AddTitle

            ' Defaults are the first element type, converting from a specific color to a specific
            ' color, with both editors built from Nothing.
            Me.SelectedTarget = Targets.First()
            Me.SelectedFrom = FromViewModel.FromColor
            Me.SelectedTo = ToViewModel.ToColor
            From = New RGBViewModel(Nothing)
            [To] = New RGBViewModel(Nothing)
        End If
    End Sub

    Public ReadOnly Property WindowTitle As String

    Public ReadOnly Property FromChoices As List(Of FromViewModel)

    Private _selectedFrom As FromViewModel
    Public Property SelectedFrom As FromViewModel
        Get
            Return _selectedFrom
        End Get
        Set(value As FromViewModel)
            _selectedFrom = value
            NotifyPropertyChanged("SelectedFrom")
        End Set
    End Property

    Public ReadOnly Property Targets As List(Of TargetViewModel)

    Private _selectedTarget As TargetViewModel
    Public Property SelectedTarget As TargetViewModel
        Get
            Return _selectedTarget
        End Get
        Set(value As TargetViewModel)
            _selectedTarget = value

            ' Fonts cannot take a transparent destination. Their list omits it, and a transparent
            ' selection falls back to ToChoices.First, which is ToColor.
            If value.Type = ElementType.Font Then
                Me.ToChoices = ToViewModel.FontChoices
                If SelectedTo IsNot Nothing AndAlso SelectedTo.[Option] = ToEnum.Transparent Then SelectedTo = ToChoices.First
            Else
                ToChoices = ToViewModel.AllChoices
            End If

            ' ToChoices has no notifying setter, so both changes are announced here once the list
            ' and the selection are settled.
            NotifyPropertyChanged("ToChoices")
            NotifyPropertyChanged("SelectedTo")
        End Set
    End Property

    Public Property From As RGBViewModel
    Public Property [To] As RGBViewModel

    Public Property ToChoices As List(Of ToViewModel)

    Private _selectedTo As ToViewModel
    Public Property SelectedTo As ToViewModel
        Get
            Return _selectedTo
        End Get
        Set(value As ToViewModel)
            _selectedTo = value
            NotifyPropertyChanged("SelectedTo")
        End Set
    End Property

End Class
End Namespace
