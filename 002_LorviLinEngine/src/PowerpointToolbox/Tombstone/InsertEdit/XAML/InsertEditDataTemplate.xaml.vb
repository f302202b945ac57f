' Date picker key handling for the data template. Typed characters clear the date instead of being
' entered as text.
Option Explicit On
Option Strict On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace PowerpointToolbox.Tombstone.InsertEdit.XAML
Public Class InsertEditDataTemplate

    Private ReadOnly _nonResetingKey As New List(Of Key) _
                    From {Key.Tab, Key.Left, Key.Up, Key.Right, Key.Down, Key.LeftCtrl, Key.LeftShift, Key.RightCtrl, Key.RightShift}

    ''' <summary>
    ''' Enter opens the calendar and the listed navigation and modifier keys pass through. Any other
    ''' key clears the text and is marked handled, so it is never typed.
    ''' </summary>
    Sub DatePicker_Previewkeydown(sender As Object, e As KeyEventArgs)

        Dim datePicker = DirectCast(sender, DatePicker)

        If e.Key = Key.Enter Then
            datePicker.IsDropDownOpen = True
        ElseIf Not _nonResetingKey.Contains(e.Key) Then
            datePicker.Text = ""
            e.Handled = True
        End If

    End Sub

End Class
End Namespace
