' Holds generated thumbnail images together with the folder they were created in. Dispose releases
' every image and then deletes that folder and its contents.
Imports System.Drawing
Imports System.IO
Imports LorviLin.Common.Extensions

Namespace Tools.ThumbnailCreation
Public Class Thumbnails
    Implements IDisposable

    Public ReadOnly Property Images As List(Of Image)
    Private ReadOnly Property Directory As DirectoryInfo

    Public Sub New(ByVal images As List(Of Image), ByVal directory As DirectoryInfo)
        Me.Images = images
        Me.Directory = directory
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The empty Catch means an error from one image silently skips the remaining disposals and
        ' the folder deletion.
        Try
            For Each i In Images
                i.Dispose()
            Next
            'Delete the folder in which thumbnails were created
            Directory.SaferDeleteFolderAndContent()
        Catch
        End Try
    End Sub

End Class
End Namespace
