' Keeps one process-wide list of the Word templates in the user's template folder and persists it
' through WordTemplateListPersistence as a binary file plus a JSON file. GetInstance loads the
' stored list and caches it. When no stored bin file exists, it rebuilds the list by scanning the
' template folder, which is allowed only while exactly one Word instance from this install is
' running. The edit methods change files on disk first, then the list, then call Save. Save writes
' both files and signals the change handler that Word templates are out of date. The handler field
' is marked NonSerialized, and Load reattaches the shared handler instance.
Imports System.IO
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Config
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.PathAndNameValidation
Imports LorviLin.Common.Processes
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.Tools.CommonTools
Imports LorviLin.Engine.Tools.UI

Namespace WordToolbox.Template

    '=> Classe Liste des Template
    <Serializable>
    <SerializedIn("WordTemplateListPersistence", Method.Latest, "WordTemplateList.bin file")>
    <SerializedIn("WordTemplateListPersistence", Method.Legacy, "WordTemplateList.json file")>
    Public Class WordTemplateList : Inherits LorviLin.Common.Serialization.ConfigurationVersionDTO
        Implements IWordTemplateList

#Region "PUBLIC PROPERTIES"

        ''' <summary>
        ''' List of LorviLin templates of the current user
        ''' </summary>
        Public ReadOnly Property TemplateList As List(Of WordTemplate) Implements IWordTemplateList.TemplateList
            Get
                Return _templateList
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Returns the cached instance unless none exists or the cached one is flagged corrupt. A
        ''' fresh placeholder starts flagged corrupt. If the bin file exists, Load replaces the
        ''' placeholder and clears the flag, and any load failure surfaces as ErrorMessageException.
        ''' With no bin file the placeholder stays flagged, so the folder scan below runs and Save
        ''' writes new files.
        ''' </summary>
        Public Shared Function GetInstance() As WordTemplateList
            If _instance Is Nothing OrElse _instance._corruptFlag Then
                _instance = New WordTemplateList(OfficeAddin.TemplatesAndStylesChange.TemplatesAndStylesChangeHandler.Instance) With {._corruptFlag = True}

                Dim binFile As New IO.FileInfo(WordTemplateListPersistence.BinFilePath)
                If binFile.Exists Then
                    Try
                        _instance = WordTemplateListPersistence.Load()
                        _instance._corruptFlag = False
                    Catch ex As Exception
                        Log.Info("Deserialize template Library Object : Failure", ex)

                        Throw New ErrorMessageException(Messages.Instance.Common.LorviLinCustomizationCorrupted, ex)
                    End Try
                Else
                    Log.Error("Template library storage file is missing")
                    _instance._corruptFlag = True
                End If
            End If

            ' At this point the flag is set only when the bin file was missing, because a
            ' successful load cleared it and a failed load threw.
            If _instance._corruptFlag Then
                _instance.ExtractListFromFolders()
                _instance.Save()
            End If

            ' The flag is still set only when the scan returned early because the Word instance
            ' count was not exactly one; other scan failures throw.
            If _instance._corruptFlag Then
                Throw New ErrorMessageException(Messages.Instance.Common.LorviLinCustomizationCorrupted)
            End If

            Return _instance
        End Function

        ''' <summary>
        ''' Json.NET uses this parameterless constructor during deserialization, and it binds the
        ''' shared change handler.
        ''' </summary>
        <Newtonsoft.Json.JsonConstructor>
        Private Sub New()
            Me.New(OfficeAddin.TemplatesAndStylesChange.TemplatesAndStylesChangeHandler.Instance)
        End Sub

        ''' <summary>
        ''' Creates an empty list bound to the given change handler, with the minimum version set to
        ''' 0.0.0.0.
        ''' </summary>
        Public Sub New(changeHandler As OfficeAddin.TemplatesAndStylesChange.ITemplatesAndStylesChangeHandler)
            _changeHandler = changeHandler
            _templateList = New List(Of WordTemplate)
            Me.MinimumLorviLinVersion = "0.0.0.0"
        End Sub

        Public Property TemplatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler Implements IWordTemplateList.TemplatesAndStylesChangeHandler
            Get
                Return _changeHandler
            End Get
            Set(value As ITemplatesAndStylesChangeHandler)
                _changeHandler = value
            End Set
        End Property

        ''' <summary>
        ''' Save current Word Template List
        ''' </summary>
        Public Sub Save() Implements IWordTemplateList.Save
            ' Each save builds a persistence object over this list in the default template folder,
            ' which writes both formats and then signals the handler.
            Dim tempManager = New WordTemplateListPersistence(Me)
            tempManager.Save()
        End Sub

        ''' <summary>
        ''' Generate lorvilin template list from existing Lorvilin templates in folders
        ''' </summary>
        Private Sub ExtractListFromFolders()
            ' The list is rebuilt only when exactly one Word instance from this install is
            ' running. With two or more, or none, it logs, shows a message and returns with the
            ' list and the corrupt flag unchanged. Every exception, including the one for a
            ' missing template folder, is logged as fatal and rethrown.
            Try
                Dim countInstancesOfWord = OfficeProcesses.CountLorviLinAppsStartedFromCurrentInstall(OfficeAppType.Word)

                If countInstancesOfWord > 1 Then
                    Log.[Error]("Template list generation canceled because several word instances were detected")
                    LorviLin.Common.UserDialog.ShowMsgBox(Messages.Instance.Word.SeveralInstanceDetected,
                                           MsgBoxStyle.MsgBoxSetForeground Or
                                           MsgBoxStyle.Critical Or
                                           MsgBoxStyle.Question,
                                           Messages.Instance.Common.TitleActionImpossible)
                    Return
                ElseIf countInstancesOfWord = 0 Then
                    Log.[Error]("Template list generation canceled because no word instances were detected")
                    LorviLin.Common.UserDialog.ShowMsgBox(Messages.Instance.Word.WordMissing,
                                           MsgBoxStyle.MsgBoxSetForeground Or
                                           MsgBoxStyle.Critical Or
                                           MsgBoxStyle.Question,
                                           Messages.Instance.Common.TitleActionImpossible)
                    Return
                End If

                Dim oDir = New DirectoryInfo(FileSystem.WordTemplates(True))
                If oDir.Exists Then
                    ' The list is replaced, not merged, so entries whose files are gone disappear.
                    _templateList = New List(Of WordTemplate)

                    For Each oFile In oDir.EnumerateFiles()
                        ' The extension match is exact, so report.docx is added while notes.txt
                        ' and ~$report.docx are skipped.
                        If _supportedExtensions.Contains(oFile.Extension) AndAlso Not oFile.Name.StartsWith("~") Then
                            _templateList.Add(New WordTemplate(oFile.Name))
                        End If
                    Next

                    _corruptFlag = False
                Else
                    Throw New ErrorMessageException(Messages.Instance.Common.LorviLinCustomizationCorrupted)
                End If
            Catch ex As Exception
                Log.Fatal("Failed to build template list", ex)
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Checks a user-chosen name in this order: length limit, non-empty, file-system naming
        ''' rules, then collision. With shouldExist True an existing file at path is accepted, which
        ''' lets a replace overwrite its own file; otherwise it is rejected as a taken name.
        ''' </summary>
        Private Shared Sub CheckNameAndPath(name As String, path As String, shouldExist As Boolean)
            If Not Libraries.IsItemNameLengthValid(name) Then Throw New ArgumentException(Messages.Instance.Common.NameCantExceed50Chars)
            If name = "" Then Throw New ArgumentException(Messages.Instance.Common.NameCannotBeEmpty)

            Dim validator As NameValidatorBase = New FileSystemNameValidator
            validator.ThrowIfInvalid(name)
            If File.Exists(path) AndAlso Not shouldExist Then Throw New ArgumentException(Messages.Instance.Common.NameAlreadyTaken)
        End Sub

        ''' <summary>
        ''' Add a new template in LorviLin
        ''' </summary>
        ''' <param name="wordDocument">add specifique templateActiveDocument</param>
        ''' <param name="name">user selected name</param>
        Friend Sub AddTemplate(ByRef wordDocument As Microsoft.Office.Interop.Word.Document, name As String, Optional index As Integer? = Nothing)
            ' The name always gets a .docx extension, whatever the source document's format, so
            ' Letter is saved as Letter.docx in the template folder.
            Dim templateName = $"{name}.docx"
            ' Typed Object because the Word interop SaveAs takes its file name as an Object.
            Dim filePath As Object = Path.Combine(FileSystem.WordTemplates(True), templateName)
            ' A value in index marks a replace, which may overwrite the existing file of the same
            ' name.
            CheckNameAndPath(name, filePath, index.HasValue)
            wordDocument.SaveAs(filePath, AddToRecentFiles:=False)
            Dim template As New WordTemplate(templateName)
            ' The page count is read from the document just saved and stored on the new entry.
            template._numberOfPages = wordDocument.ComputeStatistics(Microsoft.Office.Interop.Word.WdStatistic.wdStatisticPages)

            Dim currentBindTemplate = template

            Dim autoFillOptions As AutoFillOptionSet = Nothing
            ' If the document carries auto-fill options, they are pointed at the new template
            ' path.
            If AutoFillOptionSet.TryLoad(wordDocument, autoFillOptions) Then
                autoFillOptions.UpdateTemplatePath(currentBindTemplate.TemplatePath)
            End If

            ' Removes any thumbnail already at this template's thumbnail path, since that image
            ' was made from earlier content.
            LorviLin.Common.FileIO.FileDeleter.TrySaferDelete(currentBindTemplate.ThumbNailPath)

            ' A replace overwrites the entry at its old position so list order is kept; replacing
            ' index 2 of five entries still leaves five entries.
            If index.HasValue Then
                TemplateList(index.Value) = currentBindTemplate
            Else
                TemplateList.Add(currentBindTemplate)
            End If

            Me.Save()
        End Sub

        ''' <summary>
        ''' Remove template from list and delete it from the system
        ''' </summary>
        ''' <param name="templateToRemove">templateToRemove object</param>
        Friend Sub RemoveTemplate(ByRef templateToRemove As WordTemplate)
            ' Both files are deleted before the list changes. If either delete throws, the entry
            ' stays in the list and the error is wrapped in the restart-before-delete message.
            If templateToRemove IsNot Nothing Then
                Dim fileTemplate = New IO.FileInfo(templateToRemove.TemplatePath)
                Dim thumbNail = New IO.FileInfo(templateToRemove.ThumbNailPath)

                Try
                    fileTemplate.SaferDelete()
                    thumbNail.SaferDelete()
                Catch ex As Exception
                    Throw New Exception(Messages.Instance.Word.Template.RestartBeforeDelete, ex)
                End Try
            End If

            ' List.Remove matches by Equals and returns False without error when the item is
            ' absent.
            TemplateList.Remove(templateToRemove)

            Me.Save()
        End Sub

        ''' <summary>
        ''' Replace Template by current document
        ''' </summary>
        ''' <param name="template">templateToReplace object</param>
        ''' <param name="activeDoc">current Word document</param>
        Friend Sub ReplaceTemplate(ByRef template As WordTemplate, activeDoc As Microsoft.Office.Interop.Word.Document)
            ' The entry keeps its name and its position, because AddTemplate gets the found index
            ' and overwrites both the file and the list slot instead of appending. The caller's
            ' reference is cleared afterwards because that object has been replaced in the list.
            Dim name = template.Name
            Dim index = TemplateList.IndexOf(template)

            AddTemplate(activeDoc, name, index)
            template = Nothing
        End Sub

        ''' <summary>
        ''' Rename template
        ''' </summary>
        ''' <param name="template">selected template object</param>
        ''' <param name="renameString">userInput</param>
        Friend Function RenameTemplate(ByRef template As WordTemplate, renameString As String) As Boolean
            ' Builds the new path from the old file's directory and extension: C:\T\Memo.docm
            ' renamed to Report gives C:\T\Report.docm. The new name is checked as free before any
            ' file is touched.
            Dim templateFile = New FileInfo(template.TemplatePath)
            Dim thumb = New FileInfo(template.ThumbNailPath)

            Dim newPath = Path.GetDirectoryName(templateFile.FullName)
            newPath &= "\" & renameString
            newPath &= Path.GetExtension(templateFile.FullName)
            CheckNameAndPath(renameString, newPath, False)

            ' The old thumbnail is deleted, then the template file is moved, not copied.
            thumb.TrySaferDelete()
            templateFile.MoveTo(newPath)

            ' The old entry is removed and a new one is appended, so a renamed template moves to
            ' the end of the list.
            TemplateList.Remove(template)
            Dim newTemplate = New WordTemplate(Path.GetFileName(newPath))
            TemplateList.Add(newTemplate)
            ' Also clears any thumbnail already present at the new name's thumbnail path.
            LorviLin.Common.FileIO.FileDeleter.TrySaferDelete(newTemplate.ThumbNailPath)

            Me.Save()

            ' Always returns True; failures surface as exceptions from the checks or the move.
            Return True
        End Function

        ''' <summary>
        ''' Show the template pane for the given document
        ''' </summary>
        ''' <param name="bindedDocTemplate">Active document</param>
        Friend Sub EditTemplate(autoDocPaneManager As WordPanePerWindowWrapper(Of AutoFillIntegratorForm), bindedDocTemplate As Microsoft.Office.Interop.Word.Document)
            ' Calls TogglePane only while the pane is hidden in the active Word window, so an
            ' already visible pane is left as it is.
            Dim currentDocPane As Microsoft.Office.Interop.Word.Window = Engine.Word.Application.ActiveWindow
            If Not autoDocPaneManager.IsPaneVisible(currentDocPane) Then
                autoDocPaneManager.TogglePane(currentDocPane, bindedDocTemplate)
            End If
        End Sub

#Region "Private"

        ''' <summary>
        ''' ExtractListFromFolders matches file extensions against these with List.Contains, which
        ''' is case-sensitive.
        ''' </summary>
        Private ReadOnly _supportedExtensions As New List(Of String)({".docx", ".docm", ".doc"})
        ''' <summary>
        ''' True while the list does not come from a successful load or folder scan; GetInstance
        ''' replaces or rebuilds an instance that has it set.
        ''' </summary>
        Private _corruptFlag As Boolean = False
        Private _templateList As List(Of WordTemplate)

        ''' <summary>
        ''' Excluded from binary serialization; Load sets the shared handler on each loaded list.
        ''' </summary>
        <NonSerialized>
        Private _changeHandler As OfficeAddin.TemplatesAndStylesChange.ITemplatesAndStylesChangeHandler
        ''' <summary>
        ''' Single shared instance returned by GetInstance, replaced whenever it is found corrupt.
        ''' </summary>
        Private Shared _instance As WordTemplateList

#End Region
    End Class

    ''' <summary>
    ''' Reads and writes a template list as WordTemplateList.bin and WordTemplateList.json in one
    ''' directory, by default the user's Word template folder.
    ''' </summary>
    Public Class WordTemplateListPersistence
        Inherits LorviLin.Engine.Tools.Serialization.BaseSerializationPersistence

#Region "PUBLIC METHOD"

        ''' <summary>
        ''' A Nothing saveDirectory falls back to the default template folder.
        ''' </summary>
        Public Sub New(ByVal wordTemplateList As IWordTemplateList, Optional saveDirectory As String = Nothing)
            MyBase.New(If(saveDirectory, DefaultSaveDirectoryPath), BinFileName, JsonFileName)
            _wordTemplateList = wordTemplateList
        End Sub

        ''' <summary>
        ''' Writes the binary file first, then JSON, and signals the handler only after both writes
        ''' succeed; an exception from either write skips the signal.
        ''' </summary>
        Public Sub Save()
            Log.Info("Saving Word Template List Object")

            MyBase.SerializeAsBinary(_wordTemplateList)
            MyBase.SerializeAsJson(_wordTemplateList)

            Log.Info("Saving Word Template List Object: Success")

            _wordTemplateList.TemplatesAndStylesChangeHandler.SignalWordTemplatesOutOfDate()
        End Sub

        ''' <summary>
        ''' The base Load receives both file names and both readers and returns the list it chooses.
        ''' The handler is then set on the result, so a loaded list is always bound to the shared
        ''' handler.
        ''' </summary>
        Public Shared Function Load(Optional ByVal directoryPath As String = Nothing) As WordTemplateList
            directoryPath = If(directoryPath, DefaultSaveDirectoryPath)
            Dim templates =
                LorviLin.Engine.Tools.Serialization.BaseSerializationPersistence.Load(Of WordTemplateList)(
                    directoryPath,
                    JsonFileName, BinFileName,
                    Function(jsonFilePath) DeserializeFromJson(jsonFilePath),
                    Function(binaryFilePath) DeserializeFromBinary(binaryFilePath)
                )
            templates.TemplatesAndStylesChangeHandler = LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange.TemplatesAndStylesChangeHandler.Instance
            Return templates
        End Function

        Public Shared Function DeserializeFromJson(jsonFilePath As String) As WordTemplateList
            Return LorviLin.Engine.Tools.Serialization.BaseSerializationPersistence.DeserializeFromJson(Of WordTemplateList)(jsonFilePath)
        End Function

        Public Shared Function DeserializeFromBinary(binaryFilePath As String) As WordTemplateList
            Return LorviLin.Engine.Tools.Serialization.BaseSerializationPersistence.DeserializeFromBinary(Of WordTemplateList)(binaryFilePath)
        End Function

#End Region

#Region "Private"

        Private Const BinFileName As String = "WordTemplateList.bin"
        Private Const JsonFileName As String = "WordTemplateList.json"
        ReadOnly _wordTemplateList As IWordTemplateList

        Private Shared ReadOnly DefaultSaveDirectoryPath As String =
            LorviLin.Common.Config.FileSystem.WordTemplates(True)
        ''' <summary>
        ''' Full path of the default bin file; GetInstance checks whether it exists to choose
        ''' between loading and scanning.
        ''' </summary>
        Friend Shared ReadOnly BinFilePath As String =
            GetFilePath(DefaultSaveDirectoryPath, BinFileName)

#End Region

    End Class

End Namespace
