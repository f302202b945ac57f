' Manages the list of custom colours edited in a dialog: it wires each colour's delete request to
' removal from the shared collection, adds blank colours on demand, and on save checks the names,
' asks for a .pptx destination and refuses one that is already open. Success is signalled only by
' CloseOk, which CustomColorWindow turns into a true DialogResult; the caller then reads FileName
' and the collection.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports Microsoft.Win32
Imports System.IO
Imports LorviLin.Common

Namespace PowerPoint.Integrator.CustomColors
    Public Class CustomColorsViewModel
        Inherits NotifyPropertyChangedBase

        Public ReadOnly Property CustomColors As ObservableCollection(Of CustomColorViewModel)
        Public Property FileName As String
        Public Property SaveCommand As ICommand = New ActionCommand(AddressOf OnSave, True, "PowerPoint Custom Colors save")
        Public Property AddColorCommand As ICommand = New ActionCommand(AddressOf AddColor, True, "PowerPoint Custom Colors add color")

        Public Event CloseOk As EventHandler

        ''' <summary>
        ''' Handlers are attached only to colours present now; later items get one only when added
        ''' through AddColor.
        ''' </summary>
        Sub New(colors As ObservableCollection(Of CustomColorViewModel))

            AddDeleteHandlers(colors)
            _CustomColors = colors
        End Sub


        Private Sub AddDeleteHandlers(customColorsList As ObservableCollection(Of CustomColorViewModel))
            For Each color In customColorsList
                AddHandler color.PleaseDeleteMe, AddressOf DeleteColor
            Next
        End Sub

        Private Sub AddColor()
            Dim color = New CustomColorViewModel()
            AddHandler color.PleaseDeleteMe, AddressOf DeleteColor
            CustomColors.Add(color)
        End Sub

        Private Sub DeleteColor(sender As Object, e As EventArgs)
            Dim color = DirectCast(sender, CustomColorViewModel)
            ' Unsubscribing before removal means the removed colour no longer references this view
            ' model.
            RemoveHandler color.PleaseDeleteMe, AddressOf DeleteColor
            CustomColors.Remove(color)
        End Sub


        Private Sub OnSave()
            ' Validation runs before any dialog, so an invalid list never prompts for a file.
            If Not AreColorNamesValid() Then
                UserDialog.ImpossibleActionMessage("All colors must have a distinct name.")
                Return
            End If

            Dim saveDialog As New SaveFileDialog With {
                    .DefaultExt = ".pptx",
                    .Filter = "PowerPoint Presentation|*.pptx"
                }

            If saveDialog.ShowDialogForLorviLin Then
                FileName = saveDialog.FileName

                If Tools.CommonTools.IsFileOpened(FileName) Then
                    UserDialog.ImpossibleActionMessage(
                        "The file is used by another process. Make sure the destination file is closed or choose another one.")
                    Return
                End If

                RaiseEvent CloseOk(Me, Nothing)
            End If

        End Sub

        Private Function AreColorNamesValid() As Boolean
            Dim NoColorNameEmpty As Boolean = Not CustomColors.Any(Function(color) String.IsNullOrEmpty(color.ColorName))
            ' Grouping uses default string equality, so "Blue" and "blue" count as distinct; an
            ' empty list passes both checks.
            Dim ColorNamesDistinct As Boolean = Not CustomColors.GroupBy(Function(cc) cc.ColorName).Any(Function(g) g.Count() > 1)
            Return If(NoColorNameEmpty, ColorNamesDistinct, False)
        End Function

    End Class
End Namespace
