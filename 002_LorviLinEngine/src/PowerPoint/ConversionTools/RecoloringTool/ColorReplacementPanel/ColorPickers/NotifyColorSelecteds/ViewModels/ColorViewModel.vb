' Wraps one color for a picker entry: executing SelectCommand raises ColorSelected with the color,
' and SelectColor marks the entry as selected when handed an equal color.
Imports System.Windows.Input
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.NotifyColorSelecteds.ViewModels
    Public Class ColorViewModel
        Implements INotifyColorSelected

#Region "Properties"

        Public Property Color As Drawing.Color

        Public Property IsSelected As Boolean

#End Region

#Region "Events"

        Public Event ColorSelected(selectedColor As Drawing.Color) Implements INotifyColorSelected.ColorSelected

#End Region

#Region "Commands"

        Public ReadOnly Property SelectCommand As ICommand
            Get
                ' A new command is built on every read; the lambda reads Color when it runs, so it
                ' raises the current value.
                Return New ActionCommand(Sub() RaiseEvent ColorSelected(Color), True)
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New(color As Drawing.Color)
            Me.Color = color
        End Sub

#End Region

        Public Sub SelectColor(selectedColor As Drawing.Color) Implements INotifyColorSelected.SelectColor
            ' System.Drawing.Color equality also compares the name and known-color state, so
            ' Color.Red does not equal Color.FromArgb(255, 0, 0); a non-matching color leaves
            ' IsSelected as it was.
            If Color = selectedColor Then
                IsSelected = True
            End If
        End Sub
    End Class
End Namespace
