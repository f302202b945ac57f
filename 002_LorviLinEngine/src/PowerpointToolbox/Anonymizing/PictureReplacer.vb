' Replaces pictures in PowerPoint slides and Word documents with one image taken from an embedded
' assembly resource, leaving shapes the engine recognises as its own linked objects untouched. The
' resource is written to the given file path lazily, on the first picture that actually needs
' replacing, and the _fileCreated flag makes every later replacement reuse that same file. Each
' replacement reads the old shape's position and size, adds the new picture embedded in the
' document rather than linked, and deletes the original. Dispose removes the file only if it was
' written, so one instance should serve a whole run and be disposed after all replacements.
Imports System.Drawing
Imports Microsoft.Office
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.ImportExcel.ExportedData

Namespace PowerpointToolbox.Anonymizing
    Class PictureReplacer
        Implements IDisposable
        Private ReadOnly _embeddedResourceName As String
        Private ReadOnly _filePath As String
        ''' <summary>
        ''' Set once the resource has been written; it stops the file from being rewritten and tells
        ''' Dispose whether there is anything to delete.
        ''' </summary>
        Private _fileCreated As Boolean
        Sub New(embeddedResourceName As String, fileInfo As IO.FileInfo)
            _embeddedResourceName = embeddedResourceName
            _filePath = fileInfo.FullName
        End Sub

        Private Sub SaveRessourceInFile()
            Using stream = Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(_embeddedResourceName)
                ' FileMode.Create overwrites any existing file at the path, so a file left at that
                ' path is replaced rather than reused.
                Using fileStream = New IO.FileStream(_filePath, IO.FileMode.Create, IO.FileAccess.Write)
                    stream.CopyTo(fileStream)
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' If picture is an LorviLin object, we keep it. Otherwise we replace it by an LorviLin picture
        ''' </summary>
        ''' <returns>The new picture</returns>
        Public Function ReplacePowerPointPictureShape(picture As MsPowerPoint.Shape, shapes As MsPowerPoint.Shapes) As MsPowerPoint.Shape
            If ImportExcel.LorviLinLink.LinkStoredInformation.IsLorviLinLink(picture) Then
                Return picture
            End If

            If Not _fileCreated Then
                SaveRessourceInFile()
                _fileCreated = True
            End If

            ' Position and size are captured before Delete, because the deleted shape can no
            ' longer be read.
            Dim rectangle As New RectangleF(picture.Left, picture.Top, picture.Width, picture.Height)
            picture.Delete()
            ' msoFalse for LinkToFile and msoTrue for SaveWithDocument embed the picture in the
            ' presentation instead of linking to the file, so the file can be deleted on Dispose.
            Dim addPicture As MsPowerPoint.Shape = shapes.AddPicture(_filePath, Core.MsoTriState.msoFalse, Core.MsoTriState.msoTrue, rectangle.Left, rectangle.Top, rectangle.Width, rectangle.Height)
            Return addPicture
        End Function

        ''' <summary>
        ''' If picture is an LorviLin object, we keep it. Otherwise we replace it by an LorviLin picture
        ''' </summary>
        ''' <returns>The new picture</returns>
        Public Function ReplaceWordPictureShape(picture As MsWord.Shape) As MsWord.Shape
            If ImportExcel.LorviLinLink.LorviLinLinkWordShape.IsImportShape(New ExportedWordFreeShape(picture)) Then
                Return picture
            End If

            If Not _fileCreated Then
                SaveRessourceInFile()
                _fileCreated = True
            End If

            Dim replacement = picture.Anchor.Document.Shapes.AddPicture(_filePath, _
                                                                        Core.MsoTriState.msoFalse, _
                                                                        Core.MsoTriState.msoTrue, _
                                                                        picture.Left, picture.Top, picture.Width, picture.Height, _
                                                                        picture.Anchor)
            ' Geometry is copied from the original again before it is deleted, so the replacement
            ' ends up with the old shape's exact height, width and place.
            replacement.Height = picture.Height
            replacement.Width = picture.Width
            replacement.Top = picture.Top
            replacement.Left = picture.Left
            picture.Delete()
            Return replacement
        End Function

        ''' <summary>
        ''' If picture is an LorviLin object, we keep it. Otherwise we replace it by an LorviLin picture
        ''' </summary>
        ''' <returns>The new picture</returns>
        Public Function ReplaceWordPictureInlineShape(picture As MsWord.InlineShape) As MsWord.InlineShape
            If ImportExcel.LorviLinLink.LorviLinLinkWordShape.IsImportShape(New ExportedWordInlineShape(picture)) Then
                Return picture
            End If

            If Not _fileCreated Then
                SaveRessourceInFile()
                _fileCreated = True
            End If

            Dim replacement = picture.Range.InlineShapes.AddPicture(_filePath, _
                                                                    Core.MsoTriState.msoFalse, _
                                                                    Core.MsoTriState.msoTrue, _
                                                                    picture.Range)
            ' The inline picture is inserted at the original's range and given its width and
            ' height; its position follows from the range itself.
            replacement.Width = picture.Width
            replacement.Height = picture.Height
            picture.Delete()
            Return replacement
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If _fileCreated Then
                Common.FileIO.FileDeleter.TrySaferDelete(_filePath)
            End If
        End Sub
    End Class
End Namespace
