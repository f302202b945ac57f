' Checks the inputs of the Finalize and Send windows. File names go through a file-system name
' validator, and destination folders go through a structured path. The latest messages are kept in
' FileError and PathError for display. Finalize validation runs in order: the path, then a Save As
' prompt if the presentation was never saved, then a question about replacing an existing file.
' The first step that fails stops the rest. Each call overwrites the error fields, so an instance
' should serve one input only.
Imports System.IO
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Stats.Tracking
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Common.PathAndNameValidation
Imports LorviLin.Common.Helpers

Namespace PowerPoint.Finalization

Public Class InputsValidation
    Public FileError As String
    Public PathError As String

    ''' <summary>
    ''' Path checks come first, so invalid input never opens a dialog. The Save As prompt comes
    ''' before the existence check.
    ''' </summary>
    Public Function ValidateFinalizeInput(presentation As Microsoft.Office.Interop.PowerPoint.Presentation, fileNameWithExtension As String, folderPath As String) As Boolean
        Dim structuredPath = folderPath.ToStructuredPath()
        Dim pathIsValid = GetPathIsValid(structuredPath, fileNameWithExtension)
        If pathIsValid = False Then
            Return False
        End If

        If ToolsPpt.PromptSaveAsIfNeverSaved(presentation) = False Then
            Return False
        End If

        Dim filePath = Path.Combine(folderPath, fileNameWithExtension)

        ' True when no file exists at the combined path, or when the user agrees to replace it.
        Return PathValidator.FileAlreadyExistsAndUserHasDeclinedToReplace(filePath) = False

    End Function

    ''' <summary>
    ''' Only the bare name is checked here. Callers pass it without an extension, and FileError
    ''' takes the validator's message.
    ''' </summary>
    Public Function ValidateFileName(fileName As String) As Boolean
        Dim nameValidator As NameValidatorBase = New FileSystemNameValidator()
        Return nameValidator.Validate(fileName, FileError)
    End Function

    ''' <summary>
    ''' Checks the name and the destination both, so that both errors can be shown at once.
    ''' </summary>
    Public Function ValidateSampleDocumentInputs(fileNameWithoutExtension As String, folderPath As String, extension As String) As Boolean
        ' Both checks run before AndAlso combines them. This sets FileError and PathError together
        ' rather than stopping at the first failure.
        Dim fileNameIsValid = ValidateFileName(fileNameWithoutExtension)
        Dim pathIsValid = GetPathIsValid(folderPath.ToStructuredPath(), fileNameWithoutExtension & extension)
        Return fileNameIsValid AndAlso pathIsValid
    End Function


    Private Function GetPathIsValid(folderPath As StructuredPath, fileNameWithExtension As String) As Boolean
        ' AndAlso skips IsPathValid when a segment fails, so PathError keeps the segment message.
        Return AreSegmentsValid(folderPath) AndAlso
               PathValidator.IsPathValid(fileNameWithExtension, folderPath.PathAsString, PathError)
    End Function

    Private Function AreSegmentsValid(folderPath As StructuredPath) As Boolean
        ' Only SharePoint paths get a per-segment name check. Other folders rely on IsPathValid
        ' alone.
        If Not folderPath.IsSharepoint Then
            Return True
        End If

        Dim nameValidator = folderPath.GetNameValidator
        Dim pathSegments = folderPath.GetPathSegments
        ' All stops at the first failing segment, whose message stays in PathError. With no
        ' segments the result is True.
        Return pathSegments.All(Function(segment) nameValidator.Validate(segment, PathError))
    End Function
    ''' <summary>
    ''' Shared and touches no error field. The result depends only on whether the presentation is
    ''' saved or the user saves it.
    ''' </summary>
    Public Shared Function ValidateSendInputsAndSaveIfNeeded(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As Boolean
        If ToolsPpt.PromptSaveAsIfNeverSaved(presentation) = False Then
            Return False
        End If

        Return True
    End Function
    Public Function IsAnySlideSelected(documentWindow As Microsoft.Office.Interop.PowerPoint.DocumentWindow) As Boolean
        Dim selection = documentWindow.Selection
        ' A missing selection gives False. Otherwise the selection counts when its type is slides
        ' or when it reports slides.
        Dim anySlideSelected As Boolean = (selection IsNot Nothing) AndAlso (selection.Type = Microsoft.Office.Interop.PowerPoint.PpSelectionType.ppSelectionSlides OrElse selection.HasSlides)
        Return anySlideSelected
    End Function
End Class
End Namespace
