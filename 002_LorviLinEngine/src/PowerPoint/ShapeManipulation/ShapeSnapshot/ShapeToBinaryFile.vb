' Lets the user save a shape to a .bin file and later paste it back onto a slide, using standard
' Windows file dialogs. SaveShape serializes the shape with PptShapeSerializer and writes the
' bytes to the chosen path. LoadAndPasteShape reads the chosen file through
' StoredItem.GetDataFromFile and hands the bytes to the deserializer, which pastes onto the given
' slide. Both go through GetFilePath, whose empty result on cancel ends the operation without any
' message.
Imports System.IO
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization
Imports Microsoft.Office.Interop.PowerPoint
Imports WinForms = System.Windows.Forms

Namespace PowerPoint.ShapeManipulation.ShapeSnapshot
Public Class ShapeToBinaryFile
    Private Const ShapeBinaryFileFilter As String = "Shape binary file (*.bin)|*.bin"

    Public Shared Sub LoadAndPasteShape(destinationSlide As Microsoft.Office.Interop.PowerPoint.Slide)
        Dim sourceFile = GetSourceFilePath()
        If String.IsNullOrEmpty(sourceFile) Then
            Exit Sub
        End If
        Dim sourceFileInfo = New FileInfo(sourceFile)
        ' A path that no longer exists when it is read also ends the load silently.
        If Not sourceFileInfo.Exists Then
            Exit Sub
        End If
        Dim data As Byte() = StoredItem.GetDataFromFile(sourceFileInfo)
        PptShapeSerializer.DeserializeAndPaste(destinationSlide, data)
    End Sub

    Public Shared Sub SaveShape(shape As Microsoft.Office.Interop.PowerPoint.Shape)
        Dim destinationFilePath = GetDestinationFilePath()
        If String.IsNullOrEmpty(destinationFilePath) Then
            Exit Sub
        End If
        Dim shapeData As Byte() = New PptShapeSerializer().Serialize(shape)
        ' FileMode.Create overwrites an existing file at that path rather than appending to it.
        Using file As FileStream = New FileStream(destinationFilePath, FileMode.Create, FileAccess.Write)
            file.Write(shapeData, 0, shapeData.Length)
        End Using
    End Sub

    Private Shared Function GetSourceFilePath() As String
        Return GetFilePath(Of WinForms.OpenFileDialog)("Load shape")
    End Function

    Private Shared Function GetDestinationFilePath() As String
        Return GetFilePath(Of WinForms.SaveFileDialog)("Save selected shape as")
    End Function

    ''' <summary>
    ''' The New constraint lets one method build either an Open or a Save dialog. RestoreDirectory
    ''' puts the process's current directory back after the dialog closes.
    ''' </summary>
    Private Shared Function GetFilePath(Of T As {WinForms.FileDialog, New})(title As String) As String
        Using dialogBox As T = New T With {.Title = title, .Filter = ShapeBinaryFileFilter, .RestoreDirectory = True}
            If dialogBox.ShowDialogForLorviLin() = WinForms.DialogResult.OK Then
                Return dialogBox.FileName
            End If
        End Using
        ' Callers treat the empty string as "cancelled".
        Return String.Empty
    End Function
End Class
End Namespace
