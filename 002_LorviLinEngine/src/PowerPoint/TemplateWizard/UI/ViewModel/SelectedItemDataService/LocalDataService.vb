' Image service for items whose image entry holds a file system path. The bytes are read
' synchronously from disk and wrapped in a completed task. smallVersion is not used.
Imports System.IO
Imports System.Threading.Tasks
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.UI.ViewModel.SelectedItemDataService

    Public Class LocalDataService
        Inherits DataServiceBase

        Public Sub New(imageField As String,
                       labelField As String,
                       initialsField As String,
                       contentProvider As IContentProvider)
            MyBase.New(imageField, labelField, initialsField, contentProvider)
        End Sub

        Public Overrides Function GetImageAsync(externalId As String, smallVersion As Boolean) As Task(Of Byte())
            Dim imagePath As String = GetCurrentItem(externalId).Data.GetValueOrDefault(ImageField)
            ' An item without an image entry yields a Nothing result instead of an error.
            If imagePath Is Nothing Then
                Return Task.FromResult(Of Byte())(Nothing)
            End If
            Dim imageFile = New FileSystemPath(imagePath).GetFileInfo()
            ' A missing file is logged and treated like no image, so the caller gets Nothing.
            If Not imageFile.Exists Then
                Log.Warning($"Image file {imagePath} not found")
                Return Task.FromResult(Of Byte())(Nothing)
            End If

            ' Read errors throw directly from GetImageAsync, not through the returned task,
            ' because the method is not Async.
            Return Task.FromResult(File.ReadAllBytes(imageFile.FullName))
        End Function

    End Class

End Namespace
