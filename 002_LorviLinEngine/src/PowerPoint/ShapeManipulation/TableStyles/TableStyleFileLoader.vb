Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Serialization
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles.Serializable
Imports LorviLin.Engine.Tools.UI.WPF

Namespace PowerPoint.ShapeManipulation.TableStyles
    ''' <summary>
    ''' Loads table styles from JSON files in several folders. Unreadable files are skipped, and a
    ''' single toaster is shown when any skipped file needs a newer version.
    ''' </summary>
    Public Class TableStyleFileLoader
        Private ReadOnly _fileSerializationService As IFileSerializationService
        Private ReadOnly _notLoadedStylesToasterDisplayer As Toasters.IToasterDisplayer
        Private Shared ReadOnly DefaultVersion As New Version(0, 0, 0, 0)
        Private Property RequiredLorviLinVersion As Version

        Sub New(fileSerializationService As IFileSerializationService, notLoadedStylesToasterDisplayer As Toasters.IToasterDisplayer)
            _fileSerializationService = fileSerializationService
            _notLoadedStylesToasterDisplayer = notLoadedStylesToasterDisplayer
        End Sub

        Public Function LoadFrom(directories As IEnumerable(Of (IO.DirectoryInfo, Boolean)), searchPattern As String) As IEnumerable(Of Styles.TableStyle)
            ' Reset on each call, so a version found by an earlier load does not carry into this
            ' one.
            Me.RequiredLorviLinVersion = DefaultVersion
            Dim tableStyles As New List(Of Styles.TableStyle)

            ' Each tuple is a folder plus whether its styles are team styles. A Nothing folder
            ' adds no styles.
            directories.ForEach(Sub(pair) tableStyles.AddRange(LoadFrom(pair.Item1, searchPattern, pair.Item2)))

            NotifyUserIfRequiredLorviLinVersion()

            Return tableStyles
        End Function

        Private Function LoadFrom(directoryInfo As IO.DirectoryInfo, searchPattern As String, areTeamStyles As Boolean) As IEnumerable(Of Styles.TableStyle)
            Dim tableStyles = New List(Of Styles.TableStyle)

            If directoryInfo Is Nothing Then
                Return tableStyles
            End If

            ' A failing file is logged and skipped, so one bad file does not hide the rest.
            ' Exception types other than these two still propagate.
            For Each tableStyleFile In GetTableStyleFiles(directoryInfo, searchPattern)
                Try
                    Dim tableStyle = LoadStyle(tableStyleFile, areTeamStyles)

                    tableStyles.Add(tableStyle)
                Catch e As InvalidJsonVersionException
                    Log.Error($"Table Style could not be loaded from file {tableStyleFile.FullName}: {e.Message}")

                    ' Keeps the highest version across all folders so the user gets one message.
                    ' For example, files needing 2.1 and 3.0 produce a single toaster naming 3.0.
                    SetRequiredLorviLinVersionIfHigher(e.ExpectedVersion)
                Catch e As Newtonsoft.Json.JsonSerializationException
                    Log.Error($"Table Style could not be loaded from file {tableStyleFile.FullName}: {e.Message}")
                End Try
            Next

            Return tableStyles
        End Function

        Private Shared Function GetTableStyleFiles(directory As IO.DirectoryInfo, searchPattern As String) As IEnumerable(Of IO.FileInfo)
            Try
                ' Only the top folder is searched. Any error while listing it is logged and yields
                ' no files.
                Return directory.GetFiles(searchPattern, IO.SearchOption.TopDirectoryOnly)
            Catch ex As Exception
                Log.Error($"Could not load Table Style files from directory {directory}.")

                Return New List(Of IO.FileInfo)
            End Try
        End Function

        Private Function LoadStyle(file As IO.FileInfo, isTeamStyle As Boolean) As Styles.TableStyle
            Dim tableStyleDTO = _fileSerializationService.LoadVersionedJsonFrom(Of Serializable.TableStyleDTO)(file.FullName)
            ' The style name comes from the file name, e.g. "Blue.json" gives "Blue".
            Dim tableStyleName = IO.Path.GetFileNameWithoutExtension(file.Name)
            Dim thumbnailAsBytes = GetThumbnailAsBytes(tableStyleDTO)
            Return New Styles.TableStyle(tableStyleDTO, tableStyleName, isTeamStyle, thumbnailAsBytes)
        End Function

        Public Shared Function GetThumbnailAsBytes(serializableTableStyleDTO As ITableStyleDTO) As Byte()
            ' A missing thumbnail gives Nothing. Invalid Base64 throws FormatException, which
            ' LoadFrom does not catch.
            Return If(serializableTableStyleDTO.Thumbnail Is Nothing, Nothing, Convert.FromBase64String(serializableTableStyleDTO.Thumbnail))
        End Function

        Private Sub SetRequiredLorviLinVersionIfHigher(expectedVersion As Version)
            If expectedVersion <= Me.RequiredLorviLinVersion Then
                Return
            End If

            Me.RequiredLorviLinVersion = expectedVersion
        End Sub

        Private Sub NotifyUserIfRequiredLorviLinVersion()
            If Me.RequiredLorviLinVersion = DefaultVersion Then
                Return
            End If

            Dim message = String.Format(Messages.PowerPoint.ShapeManipulation.ShapeStyles.TableStyleSerializationVersionIsTooRecent, Me.RequiredLorviLinVersion)
            UserDialog.ThrowIfRunningFromTests(message)

            Dim toaster = New Toasters.ViewModels.ToasterViewModel(message, "")
            _notLoadedStylesToasterDisplayer.Display(toaster, Nothing)

            ' Reset after display so a later call starts clean.
            Me.RequiredLorviLinVersion = DefaultVersion
        End Sub
    End Class
End Namespace
