' Stores each shape style as a file named after the style plus the ".ShapeStyle" extension. Team
' styles go in the admin directory and other styles in the user directory. LoadAll reads both
' directories and concatenates the results. SaveFrom writes to a free path so it does not
' overwrite an existing file. DeleteStyles recomputes each style's path from its name and reports
' the styles whose file is still present afterwards.
Imports System.IO

Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileIO
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting

Namespace PowerPoint.ShapeManipulation.ShapeStyles
Public Class ShapeStyleFileHandler
    Implements IShapeStyleFileHandler

    Private Const ShapeStyleFileExtension As String = ".ShapeStyle"
    ''' <summary>
    ''' Both constants are passed to NameFinder when the proposed file path is already taken: the
    ''' index format is appended to the name, and at most this many attempts are made.
    ''' </summary>
    Private Const MaxNameFindIteration = 50
    Private Const AddedFileNameIndexFormat = " ({0})"

    Private ReadOnly _shapeStyleNamePattern As String
    Private ReadOnly _shapeStyleAdminDirectory As DirectoryInfo
    Private ReadOnly _shapeStyleUserDirectory As DirectoryInfo
    Private ReadOnly _shapeStyleLoader As ShapeStyleLoader

    Public Sub New(shapeStyleAdminDirectory As DirectoryInfo, shapeStyleUserDirectory As DirectoryInfo, shapeStyleLoader As ShapeStyleLoader)
        _shapeStyleNamePattern = $"*{ShapeStyleFileExtension}"
        _shapeStyleAdminDirectory = shapeStyleAdminDirectory
        _shapeStyleUserDirectory = shapeStyleUserDirectory
        _shapeStyleLoader = shapeStyleLoader
    End Sub

    Public Function LoadAll() As IEnumerable(Of IShapeStyle) Implements IShapeStyleFileHandler.LoadAll
        ' User-directory styles are loaded with False and admin-directory styles with True, and
        ' user styles come first in the result. The flag lines up with GetSavingDirectory, which
        ' maps IsTeamStyle to the admin directory.
        Dim fromTeamStyles = _shapeStyleLoader.LoadFrom(_shapeStyleUserDirectory, _shapeStyleNamePattern, False)
        Dim fromUserStyles = _shapeStyleLoader.LoadFrom(_shapeStyleAdminDirectory, _shapeStyleNamePattern, True)
        Return fromTeamStyles.Concat(fromUserStyles)
    End Function

    Public Sub SaveFrom(shapeStyle As IShapeStyle) Implements IShapeStyleFileHandler.SaveFrom
        Dim proposedFilePath = GetFilePath(shapeStyle)

        Dim proposedFilePathInfo = New FileInfo(proposedFilePath)
        ' If the style's own file path already exists, a suffixed free path is used instead of
        ' overwriting it.
        Dim actualFilePath = NameFinder.FindAvailableFilePath(proposedFilePathInfo, MaxNameFindIteration, "", AddedFileNameIndexFormat)

        Dim shapeStyleSaver = New ShapeStyleSaver()
        shapeStyleSaver.SaveTo(shapeStyle, actualFilePath)
    End Sub

    ''' <summary>
    ''' Returns the styles whose file still exists after deletion, so an empty list means every file
    ''' is gone.
    ''' </summary>
    Public Function DeleteStyles(stylesToDelete As List(Of IShapeStyle)) As List(Of IShapeStyle) Implements IShapeStyleFileHandler.DeleteStyles
        Dim failedToDelete = New List(Of IShapeStyle)

        For Each shapeStyle In stylesToDelete
            Dim deleted = DeleteStyle(shapeStyle)
            If Not deleted Then
                failedToDelete.Add(shapeStyle)
            End If
        Next

        Return failedToDelete
    End Function

    Private Function DeleteStyle(styleToDelete As IShapeStyle) As Boolean
        Dim filePath = GetFilePath(styleToDelete)
        FileDeleter.SaferDelete(filePath)
        ' Success is judged by the file's absence, so a file that was already missing counts as
        ' deleted.
        Return Not File.Exists(filePath)
    End Function

    Private Function GetFilePath(shapeStyle As IShapeStyle) As String
        ' For example, a user style named "Blue" maps to the user directory plus
        ' "Blue.ShapeStyle".
        Return GetSavingDirectory(shapeStyle).FullName.ToStructuredPath().Combine(GetFileName(shapeStyle)).PathAsString
    End Function

    Private Shared Function GetFileName(shapeStyle As IShapeStyle) As String
        Return $"{shapeStyle.Name}{ShapeStyleFileExtension}"
    End Function


    Private Function GetSavingDirectory(shapeStyle As IShapeStyle) As DirectoryInfo
        Return If(shapeStyle.IsTeamStyle,
                  _shapeStyleAdminDirectory,
                  _shapeStyleUserDirectory)
    End Function

End Class
End Namespace
