' Code-behind for the insert/edit dialog. It builds the view model for insert or edit, makes
' PowerPoint's main window its owner, binds the view model, and closes with a result on a valid OK
' or on Escape.
Option Explicit On
Option Strict On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.InsertEdit.ViewModels
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.Tombstone.InsertEdit.XAML
Public Class InsertEditTombstoneWindow

    ReadOnly Property InsertEditVM As InsertEditTombstoneWindowViewModel

    ''' <summary>
    ''' Saving a new tombstone: every field starts empty.
    ''' </summary>
    Public Sub New()
        _InsertEditVM = New InsertEditTombstoneWindowViewModel(AddressOf CenterVertically)
        Initialize()
    End Sub

    ''' <summary>
    ''' Editing a tombstone: its fields start from its metadata, and the shape can be replaced by
    ''' the selection.
    ''' </summary>
    Public Sub New(tombstone As Global.LorviLin.ContentRepository.Tombstone.TombstoneModel.PreviewTombstone, shapeRange As Microsoft.Office.Interop.PowerPoint.ShapeRange)
        _InsertEditVM = New InsertEditTombstoneWindowViewModel(AddressOf CenterVertically, tombstone.Metadata, shapeRange)
        Initialize()
    End Sub

    ''' <summary>
    ''' Called by the view model after fields load, at ContextIdle priority, so ActualHeight
    ''' reflects the laid-out grid. Example: a 1040 work area and a 600 height give Top = 220.
    ''' </summary>
    Private Sub CenterVertically()
        Top = (SystemParameters.WorkArea.Height - ActualHeight) / 2
    End Sub

    Private Sub Initialize()

        InitializeComponent()

        Me.SetOwner(New IntPtr(Engine.PowerPoint.Application.HWND))

        DataContext = InsertEditVM

    End Sub


    Private Sub OK_Button_Click(sender As Object, e As RoutedEventArgs)

        ' Re-validates with a Nothing sender so the first invalid field's message shows. Setting
        ' DialogResult closes the dialog only when OK is enabled.
        InsertEditVM.RefreshErrorMessageAndNotify(Nothing)

        If InsertEditVM.OkButtonEnabled Then
            DialogResult = True
        End If

    End Sub

    ''' <summary>
    ''' Escape ends the dialog with DialogResult False.
    ''' </summary>
    Private Sub ESC_Key(sender As Object, e As KeyEventArgs)

        If e.Key.ToString() = Key.Escape.ToString() Then
            DialogResult = False
            Close()
        End If

    End Sub

End Class
End Namespace
