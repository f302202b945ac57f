' Lists the customization packages available in an intranet repository folder. Top-level
' "*.LorviLin" files are taken newest first by last write time, and each header is read and
' checked. Files whose header fails are skipped, and the rest are wrapped as
' IntranetCustomizationPackage objects. An unreachable folder yields an empty list rather than an
' error.
Imports System.IO
Imports System.Threading.Tasks
Imports LorviLin.Common
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.BackendControllers
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.Interfaces
Imports LorviLin.Engine.Tools

Namespace Config.UpdateSystem.Controllers.Intranet
    Public Class IntranetCustomizationRepository
        Implements ICustomizationRepository

        Private ReadOnly _repositoryPath As String

        Public Sub New(repositoryPath As String)
            Me._repositoryPath = repositoryPath
        End Sub

        Public Function ListCustomizationsAsync() As Task(Of List(Of BackendControllers.CustomizationPackage)) Implements ICustomizationRepository.ListCustomizationsAsync
            ' The work runs synchronously on the caller's thread; the task is already complete
            ' when returned.
            Return Task.FromResult(ListCustomizations())
        End Function

        Private Function ListCustomizations() As List(Of BackendControllers.CustomizationPackage)
            If Not CommonTools.DirectoryExists(Me._repositoryPath, 2000) Then
                Return New List(Of BackendControllers.CustomizationPackage)
            End If

            ' Lazy query; headers are read only when ToList enumerates it below, keeping the
            ' newest-first order.
            Dim customizations = GetFiles().
                Select(AddressOf TryGetCustomization).
                Where(Function(c) c IsNot Nothing)

            Dim packages = customizations.
                Select(AddressOf CreatePackage).
                ToList()

            Return packages
        End Function


        Private Function CreatePackage(c As Customization) As BackendControllers.CustomizationPackage
            Return New IntranetCustomizationPackage(c, Me._repositoryPath)
        End Function

        Private Function GetFiles() As FileInfo()
            Dim directory = New DirectoryInfo(Me._repositoryPath)
            Dim files = directory.GetFiles("*.LorviLin", SearchOption.TopDirectoryOnly)
            Return files.OrderByDescending(Function(f) f.LastWriteTime).ToArray()
        End Function

        Private Shared Function TryGetCustomization(fileInfo As FileInfo) As Customization
            Try
                ' I/O errors, e.g. a locked file, are logged and that file is skipped.
                Return GetCustomization(fileInfo)
            Catch ex As Exception
                Logging.Log.Error("[ConfigUpdate] Enumerate Updates: failed to check header", ex)
            End Try
            Return Nothing
        End Function

        Private Shared Function GetCustomization(fileInfo As FileInfo) As Customization
            Using fileStream = fileInfo.OpenRead()
                Dim customization = CustomizationHeaderHelper.ExtractHeader(fileStream)
                ' ExtractHeader returns Nothing for an invalid header, which also drops the file;
                ' Using closes the stream either way.
                If customization IsNot Nothing Then
                    ' File name and size come from the file system, not from the header.
                    customization.FileName = fileInfo.Name
                    customization.SizeInBytes = fileInfo.Length

                    Return customization
                End If
            End Using
            Return Nothing
        End Function

    End Class
End Namespace
