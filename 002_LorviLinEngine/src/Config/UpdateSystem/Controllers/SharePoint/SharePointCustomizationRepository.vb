' Lists the customizations stored in a SharePoint document library. It reads each file's lorvilin
' field and deserializes it into customization metadata wrapped in a SharePoint package. The
' library context is built once in the constructor from the given path and path type, and each
' listing opens a new library wrapper over it. Failures are logged and turned into empty results
' instead of exceptions.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Common.OnlineFileStorage
Imports LorviLin.Common.SharePoint.Customization
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.Config.AccountSettings
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.BackendControllers
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.Interfaces

Namespace Config.UpdateSystem.Controllers.SharePoint
    Public Class SharePointCustomizationRepository
        Implements ICustomizationRepository

        ''' <summary>
        ''' Built once per repository instance, so a later change to the repository path setting
        ''' does not redirect this instance's listings.
        ''' </summary>
        Private ReadOnly _contextWrapper As SharePointContextWrapper
        
        Public Sub New(ByVal contextFactory As SharePointContextFactory, ByVal repositoryPath As String, ByVal repositoryPathType As PathType)
            _contextWrapper = contextFactory.BuildForCustomization(repositoryPath.ToStructuredPath(), repositoryPathType)
        End Sub

        Function ListCustomizationsAsync() As Task(Of List(Of CustomizationPackage)) Implements ICustomizationRepository.ListCustomizationsAsync
            ' Used only in the error message; the query itself runs against the context built in
            ' the constructor.
            Dim repositoryPath = EffectiveSettings.EffectiveSettings.Instance.RepositoryPath
            
            Try
                Using sharePointDocumentLibraryWrapper As New SharePointDocumentLibraryWrapper(_contextWrapper)
                    ' ToList runs the query while the wrapper is still open. Files with no
                    ' lorvilin field or unreadable data are skipped instead of failing the whole
                    ' list.
                    Dim customizations = sharePointDocumentLibraryWrapper.Files() _
                                 .Select(AddressOf GetCustomizationInformation) _
                                 .Where(Function(customization) customization IsNot Nothing) _
                                 .Select(Function(customization) New SharePointCustomizationPackage(customization)) _
                                 .Cast(Of CustomizationPackage)() _
                                 .ToList()
                    
                    Return Task.FromResult(customizations)
                End Using
            Catch ex As Exception
                Log.Error($"[ConfigUpdate] Could not list SharePoint customizations for {repositoryPath}", ex)
                Return Task.FromResult(New List(Of CustomizationPackage)())
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing for a file without the field or whose field fails to parse, so the
        ''' caller can filter it out. Both exception branches fall through to that final return.
        ''' </summary>
        Private Shared Function GetCustomizationInformation(ByVal file As IOnlineFileWrapper) As Customization
            Try
                Dim field = file.TryGetValue("lorvilin")
                
                If field Is Nothing Then
                    Return Nothing
                End If
                
                Dim information = SharePointCustomizationInformationSerializer.Deserialize(field)
                Return New Customization(file, information)
            Catch ex As Newtonsoft.Json.JsonException
                Log.Error("[ConfigUpdate] Could not deserialize field for SharePoint customization", ex)
            Catch ex As Exception
                Log.Error($"[ConfigUpdate] Could not parse field for SharePoint customization {file.Name}", ex)
            End Try
            Return Nothing
        End Function
    End Class
End Namespace
