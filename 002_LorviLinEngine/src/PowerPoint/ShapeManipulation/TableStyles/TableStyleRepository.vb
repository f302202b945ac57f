' Keeps the table styles stored as JSON files in a user directory and an admin directory. It loads
' them lazily into a sorted in-memory set and keeps that set in step with the files on add and
' delete. The first call to Add, Delete or GetStyles forces _orderedStyles, which in turn forces a
' single load through TableStyleFileLoader over both directories and sorts the result with
' TableStyleComparer. Team styles map to the admin directory and the rest to the user directory.
' Add and Delete raise Updated only after both the file and the set have changed.
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.Language
Imports LorviLin.Common.Serialization
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles
Imports LorviLin.Engine.Tools.Licensing

Namespace PowerPoint.ShapeManipulation.TableStyles

    Public Class TableStyleRepository
        Implements ITableStyleRepository

        Private Const TableStyleFileExtension As String = ".json"
        ''' <summary>
        ''' Upper limit on how many alternative file names NameFinder may try when picking a path
        ''' for a new style.
        ''' </summary>
        Private Const MaxNameFindIteration As Integer = 50
        ''' <summary>
        ''' Suffix format handed to NameFinder; with index 2 it formats as " (2)".
        ''' </summary>
        Private Const AddedFileNameIndexFormat As String = " ({0})"

        ReadOnly _tableStyleFileNamePattern As String = $"*{TableStyleFileExtension}"
        ReadOnly _tableStyleAdminDirectory As DirectoryInfo
        ReadOnly _tableStyleUserDirectory As DirectoryInfo
        ''' <summary>
        ''' Each directory is paired with a flag, False for the user directory and True for the
        ''' admin directory, and the pairs are passed to the loader in that order.
        ''' </summary>
        ReadOnly _tableStyleDirectories As List(Of (DirectoryInfo, Boolean))
        ReadOnly _tableStyleFileLoader As TableStyleFileLoader
        ''' <summary>
        ''' The initializer runs before the constructor body assigns the loader and directory
        ''' fields, but the inner lambda reads them only when Value is first used, by which time
        ''' construction has finished.
        ''' </summary>
        ReadOnly _orderedStyles As Lazy(Of SortedSet(Of TableStyle)) = LazySortTableStyles(UnorderedTableStyles)
        ReadOnly _fileSerializationService As IFileSerializationService

        Public Event Updated() Implements ITableStyleRepository.Updated

        ''' <summary>
        ''' Each read creates a new, unforced Lazy; the only read is in the _orderedStyles
        ''' initializer, so the files are loaded at most once.
        ''' </summary>
        Private ReadOnly Property UnorderedTableStyles As Lazy(Of IEnumerable(Of TableStyle))
            Get
                Return New Lazy(Of IEnumerable(Of TableStyle))(Function() _tableStyleFileLoader.LoadFrom(_tableStyleDirectories, _tableStyleFileNamePattern))
            End Get
        End Property

        Public Sub New(tableStyleAdminDirectory As DirectoryInfo,
                       tableStyleUserDirectory As DirectoryInfo,
                       tableStyleFileLoader As TableStyleFileLoader,
                       fileSerializationService As IFileSerializationService)
            _tableStyleAdminDirectory = tableStyleAdminDirectory
            _tableStyleUserDirectory = tableStyleUserDirectory
            _tableStyleDirectories = New List(Of (DirectoryInfo, Boolean)) From {(tableStyleUserDirectory, False), (tableStyleAdminDirectory, True)}
            _tableStyleFileLoader = tableStyleFileLoader
            _fileSerializationService = fileSerializationService
        End Sub

        Public Sub Add(newStyle As TableStyle) Implements ITableStyleRepository.Add
            Dim filePath As String = GetFilePath(newStyle)
            Dim fileInfo As New FileInfo(filePath)
            ' NameFinder chooses the path actually written, trying at most MaxNameFindIteration
            ' indexed variants of the base file name.
            Dim fileToSavePath As String = NameFinder.FindAvailableFilePath(fileInfo, MaxNameFindIteration, "", AddedFileNameIndexFormat)
            _fileSerializationService.SaveTo(newStyle.SerializableTableStyleDTO, fileToSavePath)

            ' SortedSet.Add returns False and leaves the set unchanged when the comparer finds an
            ' equal style already present, yet the file has been saved and Updated is still
            ' raised.
            _orderedStyles.Value.Add(newStyle)
            RaiseEvent Updated()
        End Sub

        Public Sub Delete(name As String) Implements ITableStyleRepository.Delete
            ' First throws InvalidOperationException when no loaded style has this name; if
            ' several match, the first in sort order is taken.
            Dim style As TableStyle = _orderedStyles.Value.First(Function(s) s.Name = name)
            Dim styleAsFilePath As String = GetFilePath(style)
            FileDeleter.SaferDelete(styleAsFilePath)
            ' Checking for the file after the delete attempt turns a failed delete into a
            ' user-facing error, and in that case the set is left unchanged and Updated is not
            ' raised.
            If File.Exists(styleAsFilePath) Then _
                Throw New ErrorMessageException(Messages.PowerPoint.ShapeManipulation.Formatting.StylesDeleteFail & name)

            _orderedStyles.Value.Remove(style)

            RaiseEvent Updated()
        End Sub

        Public Function GetStyles() As List(Of TableStyle) Implements ITableStyleRepository.GetStyles
            Return _orderedStyles.Value.ToList()
        End Function

        Private Function GetSavingDirectory(tableStyle As TableStyle) As DirectoryInfo
            If Not tableStyle.IsTeamStyle Then
                Return _tableStyleUserDirectory
            Else
                Return _tableStyleAdminDirectory
            End If
        End Function

        Private Shared Function GetFileName(tableStyle As TableStyle) As String
            Return $"{tableStyle.Name}{TableStyleFileExtension}"
        End Function

        Private Function GetFilePath(tableStyle As TableStyle) As String
            Return GetSavingDirectory(tableStyle).FullName.ToStructuredPath().Combine(GetFileName(tableStyle)).PathAsString
        End Function

        Private Shared Function LazySortTableStyles(tableStyles As Lazy(Of IEnumerable(Of TableStyle))) As Lazy(Of SortedSet(Of TableStyle))
            Return New Lazy(Of SortedSet(Of TableStyle))(Function()
                                                             ' The comparer receives the admin or integrator
                                                             ' option as it stands when the set is first built.
                                                             Dim sortedStyles As New SortedSet(Of TableStyle)(New TableStyleComparer(OptionSystem.IsAdminOrIntegrator))
                                                             sortedStyles.UnionWith(tableStyles.Value)
                                                             Return sortedStyles
                                                         End Function)
        End Function

    End Class
End Namespace
