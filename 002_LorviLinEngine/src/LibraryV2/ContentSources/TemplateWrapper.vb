' Wraps one content template so a user interface can insert the template's shape into the active
' PowerPoint slide, replace its stored shape with the selected shape, write an edited script to a
' local template folder, delete it or rename it. Reads go straight to the wrapped template, and
' changes go through the content provider service. Save and delete run inside the caller's
' asyncModifyTemplates callback, while rename calls refreshFormats itself. The public methods that
' change data start their async work without waiting for it, and each task catches its own failure
' and shows it in an error window.
Imports System.Windows.Forms
Imports LorviLin.Common
Imports LorviLin.Common.AsyncHelpers
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.UserDialog
Imports LorviLin.ContentRepository.Tombstone
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.ContentRepository.Tombstone.TombstoneExtensions
Imports LorviLin.ContentRepository.Tombstone.TombstoneModel
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Error
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization
Imports LorviLin.Engine.LibraryV2.Publish.ShapePublisher.PowerPoint.PowerPointSelectionParser
Imports LorviLin.Common.Extensions

Namespace LibraryV2.ContentSources

    Public Class TemplateWrapper

#Region "Fields"

        Private ReadOnly _template As IContentTemplate
        Private ReadOnly _contentProviderService As IContentProviderReadServiceWithTemplates

        ''' <summary>
        ''' Callback that runs a template change for the owner. Save and delete pass their work
        ''' through it, and rename does not.
        ''' </summary>
        Private ReadOnly _asyncModifyTemplates As Func(Of Func(Of Task), Task)
        ''' <summary>
        ''' Called only after a rename succeeds.
        ''' </summary>
        Private ReadOnly _refreshFormats As Action

#End Region

#Region "Properties"

        Public ReadOnly Property Name As String
            Get
                Return _template.Name
            End Get
        End Property

        Public ReadOnly Property Script As String
            Get
                Return _template.Script
            End Get
        End Property

        ''' <summary>
        ''' Nothing in this class reads or writes it, so it only holds a value for callers.
        ''' </summary>
        Public Property NewScript As String
#End Region

#Region "Constructor"

        Public Sub New(template As IContentTemplate, contentProviderService As IContentProviderReadServiceWithTemplates, asyncModifyTemplates As Func(Of Func(Of Task), Task),
                       refreshFormats As Action)
            _template = template
            _contentProviderService = contentProviderService
            _asyncModifyTemplates = asyncModifyTemplates
            _refreshFormats = refreshFormats
        End Sub

#End Region

#Region "Methods"

        Public Sub Insert()
            ' Pastes onto the item at index 1 of the active slides.
            Dim currentSlide = ToolsPpt.GetActiveSlidesOrNothing(Engine.PowerPoint.Application)(1)
            Dim shape = PptShapeSerializer.DeserializeAndPaste(currentSlide, _template.GetShapeData)
            ' Selecting the pasted shape makes it the user's current selection.
            shape.Select()
        End Sub

        Public Sub ReplaceBySelectedShape()
            Dim shapes = GetRelevantAndCompatibleShapesInSelectionOrThrow()
            ' A selection with zero compatible shapes stops here with a message, and so does one
            ' with several; nothing is saved.
            If shapes.Count <> 1 Then
                ShowMessageBox(Common.Language.Messages.PowerPoint.SingleShapeMustBeSelected, Common.Language.Messages.Instance.ImpossibleAction, MessageBoxButtons.OK)
                Return
            End If
            Dim shapeData = New PptShapeSerializer().Serialize(shapes(0))
            ' Pairs the wrapped template with the newly serialized shape data.
            Dim templateForSave = New ContentTemplateForSave(_template, shapeData)
            ' Not awaited, so this returns before the save finishes; SaveAsync reports any
            ' failure.
            SaveAndRefreshAsync(templateForSave).FireAndForget
        End Sub


        Public Function IsLocalFile() As Boolean
            Dim location = _contentProviderService.GetTemplateFilesLocation()
            ' Any location that is not an http or https address counts as local, so a folder path
            ' returns True.
            Return Not PathHelper.IsHttpOrHttps(location)
        End Function

        Public Sub SetLocalTemplateJsScript(editedScript As String)
            Dim location = _contentProviderService.GetTemplateFilesLocation()
            ' A remote location leaves the script unchanged; a file is written only for a local
            ' folder.
            If PathHelper.IsHttpOrHttps(location) Then
                Return
            ElseIf Not IsLocalFile() Then
                Return
            Else
                Dim templateName = _template.Name
                ' For location C:\T and name Foo this gives C:\T\Templates\Foo.js. WriteAllText
                ' creates or overwrites that file, but it does not create a missing Templates
                ' folder.
                Dim templatePath = IO.Path.Combine(location, "Templates", templateName & ".js")
                IO.File.WriteAllText(templatePath, editedScript)
            End If
        End Sub

        Public Sub Delete()
            ' Not awaited; DeleteAsync reports any failure itself.
            DeleteAndRefreshAsync().FireAndForget
        End Sub

        Public Sub Rename(newName As String)
            RenameAsync(newName).FireAndForget
        End Sub

#End Region

#Region "Tasks"

        Private Async Function SaveAndRefreshAsync(templateToSave As IContentTemplate) As Task
            ' The lambda delays the save until the callback invokes it.
            Await _asyncModifyTemplates(Function() SaveAsync(templateToSave))
        End Function

        Private Async Function SaveAsync(templateToSave As IContentTemplate) As Task
            ' The exception is kept and reported after the Try block, so the dialog opens outside
            ' the Catch.
            Dim errorSaving As Exception = Nothing
            Try
                Await _contentProviderService.SaveTemplateAsync(templateToSave, True)
            Catch ex As Exception
                errorSaving = ex
            End Try
            If errorSaving IsNot Nothing Then
                Call New ErrorWindow(Messages.PowerPoint.ContentSource.FailedToSaveFormat, errorSaving.Message).SaferShowDialogWithOwner()
            End If
        End Function

        Private Async Function DeleteAndRefreshAsync() As Task
            Await _asyncModifyTemplates(AddressOf DeleteAsync)
        End Function

        Private Async Function DeleteAsync() As Task
            Dim errorDeleting As Exception = Nothing
            Try
                ' Deletes by the template's current name.
                Await _contentProviderService.DeleteTemplateAsync(_template.Name)
            Catch ex As Exception
                errorDeleting = ex
            End Try
            If errorDeleting IsNot Nothing Then
                Call New ErrorWindow(Messages.PowerPoint.ContentSource.FailedToDeleteFormat, errorDeleting.Message).SaferShowDialogWithOwner()
            End If
        End Function

        Private Async Function RenameAsync(newName As String) As Task
            Dim errorRenaming As Exception = Nothing
            Try
                Await _contentProviderService.RenameFormatAsync(_template.Name, newName)
                ' Runs only when the rename succeeds. If the refresh throws, that error is also
                ' shown as a rename failure.
                _refreshFormats()
            Catch ex As Exception
                errorRenaming = ex
            End Try
            If errorRenaming IsNot Nothing Then
                Call New ErrorWindow(Messages.PowerPoint.ContentSource.FailedToRenameFormat, errorRenaming.Message).SaferShowDialogWithOwner()
            End If
        End Function
#End Region

    End Class

End Namespace
