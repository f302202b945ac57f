' Provides two image variables that differ only in how the source value becomes a local file. The
' file-system variable returns the provider's value unchanged as the path. The remote variable
' treats that value as something to download and returns the local file path that DownloadHelper
' produces.
Imports LorviLin.Common
Imports LorviLin.Common.Network
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.ShapeVariables

Public Class FileSystemImageVariable : Inherits ShapeVariableBase

  Public Sub New(id As String, contentProvider As IContentProvider, member As String)
    MyBase.New(id, contentProvider, member)
  End Sub

  Public Overrides Async Function GetLocalImagePathAsync(wizardFieldValuesById As Dictionary(Of String, String)) As Task(Of String)
    Return Await GetSourceImagePathAsync(wizardFieldValuesById)
  End Function
End Class


Public Class RemoteImageVariable : Inherits ShapeVariableBase

  Public Sub New(id As String, contentProvider As IContentProvider, member As String)
    MyBase.New(id, contentProvider, member)
  End Sub

  Public Overrides Async Function GetLocalImagePathAsync(wizardFieldValuesById As Dictionary(Of String, String)) As Task(Of String)
    ' Here the value is a download source, not a local path, so it is not returned directly.
    Dim value = Await GetSourceImagePathAsync(wizardFieldValuesById)

    Return Await DownloadHelper.DownloadBytesToLocalFileAsync(value)
  End Function
End Class
End Namespace
