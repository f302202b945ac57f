' Turns a library folder's TemplatesList.json into Template objects, each pointing at its own
' subfolder named after the template UID. A missing library folder or JSON file yields an empty
' list instead of an error.
Imports LorviLin.Common
Imports LorviLin.Common.Serialization
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Engine.PowerpointToolbox.Templates

Namespace PowerPoint.Templates.Repositories

    Public Class LibraryTemplatesDeserializer
        Friend Const TemplateslistJson As String = "TemplatesList.json"
        Protected ReadOnly LibraryDirectory As IFolder

        Private ReadOnly _templateListJsonPath As String

        Public Sub New(libraryDirectory As IFolder)
            Me.LibraryDirectory = libraryDirectory
            _templateListJsonPath = IO.Path.Combine(Me.LibraryDirectory.FullName, TemplateslistJson)
        End Sub

        Public Function DeserializeTemplates() As List(Of Template)
            If Not LibraryDirectory.Exists Then
                Return New List(Of Template)()
            End If

            Dim templatesFile = New IO.FileInfo(_templateListJsonPath)
            If Not templatesFile.Exists Then
                Return New List(Of Template)()
            End If

            Dim templatesSerializationService = New JsonFileSerializationService()
            Dim templates = templatesSerializationService.LoadFrom(Of List(Of PowerpointToolbox.Templates.TemplateDTO))(_templateListJsonPath)

            Return templates _
                .Select(Function(templateDto)
                            ' Files are resolved under LibraryDirectory plus UID, so a library at
                            ' C:\Lib and UID abc gives C:\Lib\abc. That folder is combined with
                            ' the DTO's potx file name and dynamic flag.
                            Dim templateFileManager As TemplateFileManager =
                                   New TemplateFileManager(templateDto.IsDynamic,
                                                            IO.Path.Combine(LibraryDirectory.FullName, templateDto.UID),
                                                            templateDto.PotxTemplateFileName)
                            ' The thumbnail is carried over from the DTO, and the fourth
                            ' constructor argument is always an empty string here.
                            Return New Template(templateDto.ShortName, templateDto.UID, templateFileManager, "") With {.ThumbNail = templateDto.Thumbnail}
                        End Function) _
                .ToList()
        End Function
    End Class

End Namespace
