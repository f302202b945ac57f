' Represents one color swatch for data binding. It wraps three caller-supplied actions as commands
' that apply the swatch color as fill, outline or font color. It also exposes a grid margin driven
' by whether the swatch is the first variation color.
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.ColorsToolbar
Public Class ColorViewModel

    Public Property Color As Color
    Public ReadOnly Property FillCommand As ICommand
    Public ReadOnly Property OutlineCommand As ICommand
    Public ReadOnly Property FontCommand As ICommand
    ''' <summary>
    ''' Only the first color of a variation set gets a 4-unit top margin and every other swatch gets
    ''' none, so the spacing depends solely on the constructor flag.
    ''' </summary>
    Public ReadOnly Property GridThickness As Thickness
        Get
            If _isFirstVariationColor Then
                Return New Thickness(0, 4.0, 0, 0)
            Else
                Return New Thickness(0, 0, 0, 0)
            End If
        End Get
    End Property

    Private ReadOnly _isFirstVariationColor As Boolean

    Public Sub New(color As Color,
                   fillAction As Action(Of Color),
                   outlineAction As Action(Of Color),
                   fontAction As Action(Of Color),
                   isFirstVariationColor As Boolean)
        FillCommand = New ActionCommand(Of Color)(fillAction, True, NameOf(FillCommand))
        OutlineCommand = New ActionCommand(Of Color)(outlineAction, True, NameOf(OutlineCommand))
        FontCommand = New ActionCommand(Of Color)(fontAction, True, NameOf(FontCommand))
        _isFirstVariationColor = isFirstVariationColor
        Me.Color = color
    End Sub

End Class
End Namespace
