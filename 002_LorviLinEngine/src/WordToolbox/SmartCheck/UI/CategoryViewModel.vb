Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace WordToolbox.SmartCheck.UI
    ''' <summary>
    ''' A category node of the SmartCheck tree (categoryTemplate in CategoryTemplate.xaml): the
    ''' warnings that share a Category, as WarningViewModel children. Its button fixes them all; an
    ''' inconsistency warning routes its chosen parameter here so the whole category takes it.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, Feature:="default")>
    Public Class CategoryViewModel
        Inherits TreeViewItemViewModel
        Implements IFixable

        ''' <summary>
        ''' A root node: its property changes end at the controller's SettingsViewModel.
        ''' </summary>
        Public Sub New(controller As SmartCheckController, name As String, description As String)
            MyBase.New(controller)
            MainText = name
            SecondaryText = description
        End Sub

        Public ReadOnly Property MainText As String
        Public ReadOnly Property SecondaryText As String

        Public ReadOnly Property FixButtonName As String
            Get
                Return Messages.Instance.SmartCheck.UI.FixAll
            End Get
        End Property

        Public Property FixParameter As Object Implements IFixable.FixParameter

        Public ReadOnly Property IsFixButtonEnabled As Boolean Implements IFixable.IsFixButtonEnabled
            Get
                Return Children.OfType(Of IFixable).Any(Function(c) c.IsFixButtonEnabled)
            End Get
        End Property

        Public ReadOnly Property IsFixButtonVisible As Visibility Implements IFixable.IsFixButtonVisible
            Get
                Return If(Children.OfType(Of IFixable).Any(Function(c) c.IsFixButtonVisible = Visibility.Visible), Visibility.Visible, Visibility.Collapsed)
            End Get
        End Property

        Private _fixCommand As ICommand
        Public ReadOnly Property FixCommand As ICommand
            Get
                If _fixCommand Is Nothing Then
                    _fixCommand = New ActionCommand(AddressOf Fix, True, "Word Smart Check category fix")
                End If
                Return _fixCommand
            End Get
        End Property

        ''' <summary>
        ''' Fixes every warning of the category that can still be fixed, each with the given
        ''' parameter, or with its own when none is given.
        ''' </summary>
        Public Sub Fix(fixParameters As Object) Implements IFixable.Fix
            For Each child In Children.OfType(Of IFixable).Where(Function(c) c.IsFixButtonEnabled).ToList()
                child.Fix(If(fixParameters, child.FixParameter))
            Next
            OnPropertyChanged(NameOf(IsFixButtonEnabled), True)
        End Sub
    End Class
End Namespace
