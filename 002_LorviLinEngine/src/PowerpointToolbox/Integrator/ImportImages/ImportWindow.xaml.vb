' Code-behind for a WPF window that imports image files dropped onto it as pictures on the current
' PowerPoint slide. Each drop clears the status texts, tries every dropped path, counts the
' imports that worked and shows a summary in either the OK or the not-OK text block. A file is
' inserted at the slide's top-left at its own size and named after the file, and any exception
' during insertion marks that file as failed instead of stopping the drop.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Office.Interop
Imports LorviLin.Common
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.Integrator.ImportImages
Public Class ImportWindow

    Public Sub New()
        Me.InitializeComponent()
        AddHandler DroppedFiles.Drop, AddressOf OnFileDropped
        AddHandler DroppedFiles.PreviewDragOver, AddressOf OnDropPreview
    End Sub

    Private Shared Sub OnDropPreview(sender As Object, e As DragEventArgs)
        ' Marks every drag-over as handled so the drop target's default drag handling does not
        ' process the event.
        e.Handled = True
    End Sub

    Private Sub OnFileDropped(sender As Object, e As DragEventArgs)
        ClearStatuses()
        Dim atLeastOneSuccess = False
        Dim nbImports = 0
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' The flag stays True only if every dropped path imports; one failure switches the
            ' summary to the not-OK text block even when other files were imported.
            atLeastOneSuccess = True
            Dim files As String() = e.Data.GetData(DataFormats.FileDrop)
            For Each filepath In files
                If HandleFile(filepath) Then
                    nbImports += 1
                Else
                    atLeastOneSuccess = False
                End If
            Next
        End If
        ' Zero imports covers both a drop with no file list and a drop where every file failed.
        If nbImports = 0 Then
            SetTextBlock(StatusNOK, Messages.PowerPoint.NothingToImport)
        Else
            Dim message = String.Format(Messages.PowerPoint.MessageForImageImport, nbImports)
            If atLeastOneSuccess Then
                SetTextBlock(StatusOK, message)
            Else
                SetTextBlock(StatusNOK, message)
            End If
        End If

        e.Handled = True
    End Sub

    Private Sub SetTextBlock(textBlock As TextBlock, text As String)
        textBlock.Text = text
        textBlock.Visibility = Visibility.Visible
    End Sub

    Private Sub ClearStatuses()
        StatusOK.Text = ""
        StatusOK.Visibility = Visibility.Hidden
        StatusNOK.Visibility = Visibility.Hidden
    End Sub

    Private Function HandleFile(path As String) As Boolean
        Dim folderName As String = PathHelper.GetFileOrFolderName(path)
        Try
            InsertShapeFromLocalImage(path, folderName)
            Return True
        Catch
            Return False
        End Try
    End Function

    Private Shared Sub InsertShapeFromLocalImage(path As String, shapeName As String)
        Dim pptApp As MsPowerPoint.Application = Engine.PowerPoint.Application
        Dim slide As MsPowerPoint.Slide = pptApp.ActiveWindow.View.Slide
        Dim shapes As MsPowerPoint.Shapes = slide.Shapes
        ' Width and height of -1 let PowerPoint keep the image's own size.
        Dim shape As MsPowerPoint.Shape = shapes.AddPicture(FileName:=path,
                                                                          LinkToFile:=Microsoft.Office.Core.MsoTriState.msoFalse,
                                                                          SaveWithDocument:=Microsoft.Office.Core.MsoTriState.msoTrue,
                                                                          Left:=0.0,
                                                                          Top:=0.0,
                                                                          Width:=-1,
                                                                          Height:=-1)
        shape.SaferSetName(shapeName, "Unnamed Shape")
    End Sub
End Class
End Namespace
