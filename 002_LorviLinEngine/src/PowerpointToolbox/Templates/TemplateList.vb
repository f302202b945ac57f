Imports System.IO
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Config
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.PowerPoint.Templates.Repositories

Namespace PowerpointToolbox.Templates

    ''' <summary>
    ''' The PowerPoint templates of the user, static and dynamic, in their display order. One
    ''' instance is shared; it is read from TemplateList.bin/.json, or rebuilt from the templates
    ''' folder when no stored list exists.
    ''' </summary>
    <Serializable>
    <SerializedIn("TemplateListPersistence", Method.Latest, "TemplateList.bin file")>
    <SerializedIn("TemplateListPersistence", Method.Legacy, "TemplateList.json file")>
    Public Class TemplateList : Inherits LorviLin.Common.Serialization.ConfigurationVersionDTO
        Implements ITemplateList

        Friend Const PotxTemplateFileName As String = "LorviLinTemplate.potx"
        Private Const WizardConfigurationFileName As String = "wizardConfiguration.json"

        Private Shared _instance As TemplateList

        Private _allTemplates As New List(Of Template)
        <NonSerialized> Private _changeHandler As ITemplatesAndStylesChangeHandler
        <NonSerialized> Private _staticTemplateListById As Dictionary(Of String, Template)
        <NonSerialized> Private _dynamicTemplateList As Dictionary(Of String, Template)

        ''' <summary>
        ''' The shared list. With rebuildIfMissing, a missing storage file is replaced by a list
        ''' built from the templates folder and saved; without it, an empty list is returned and
        ''' nothing is written. A storage file that cannot be read is reported, never rebuilt.
        ''' </summary>
        Public Shared Function GetInstance(Optional rebuildIfMissing As Boolean = True) As TemplateList
            If _instance IsNot Nothing Then Return _instance

            Dim persistence As New TemplateListPersistence(Nothing)
            If File.Exists(persistence.GetBinaryFilePath()) OrElse File.Exists(persistence.GetJsonFilePath()) Then
                Try
                    _instance = TemplateListPersistence.Load()
                Catch ex As Exception
                    Log.Info("Deserialize template list : Failure", ex)
                    Throw New ErrorMessageException(Messages.Instance.Common.LorviLinCustomizationCorrupted, ex)
                End Try
            ElseIf rebuildIfMissing Then
                Log.Error("Template list storage file is missing: rebuilding it from the templates folder")
                _instance = New TemplateList(OfficeAddin.TemplatesAndStylesChange.TemplatesAndStylesChangeHandler.Instance)
                _instance.ExtractListFromFolders()
                _instance.Save()
            Else
                Return New TemplateList(OfficeAddin.TemplatesAndStylesChange.TemplatesAndStylesChangeHandler.Instance)
            End If
            Return _instance
        End Function

        Public Shared Function GetAllTemplates(rebuildIfMissing As Boolean) As List(Of Template)
            Return GetInstance(rebuildIfMissing).AllTemplates
        End Function

        <Newtonsoft.Json.JsonConstructor>
        Private Sub New()
            Me.New(OfficeAddin.TemplatesAndStylesChange.TemplatesAndStylesChangeHandler.Instance)
        End Sub

        Public Sub New(changeHandler As ITemplatesAndStylesChangeHandler)
            _changeHandler = changeHandler
            Me.MinimumLorviLinVersion = "0.0.0.0"
        End Sub

        Public ReadOnly Property TemplatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler Implements ITemplateList.TemplatesAndStylesChangeHandler
            Get
                Return If(_changeHandler, OfficeAddin.TemplatesAndStylesChange.TemplatesAndStylesChangeHandler.Instance)
            End Get
        End Property

        Public ReadOnly Property AllTemplates As List(Of Template) Implements ITemplateList.AllTemplates
            Get
                Return _allTemplates
            End Get
        End Property

        Public ReadOnly Property StaticTemplateListById As Dictionary(Of String, Template) Implements ITemplateList.StaticTemplateListById
            Get
                If _staticTemplateListById Is Nothing Then FillTemplateLists()
                Return _staticTemplateListById
            End Get
        End Property

        Public ReadOnly Property DynamicTemplateList As Dictionary(Of String, Template) Implements ITemplateList.DynamicTemplateList
            Get
                If _dynamicTemplateList Is Nothing Then FillTemplateLists()
                Return _dynamicTemplateList
            End Get
        End Property

        ''' <summary>
        ''' Rebuilds the static and dynamic lists, keyed by id, from AllTemplates.
        ''' </summary>
        Public Sub FillTemplateLists() Implements ITemplateList.FillTemplateLists
            _staticTemplateListById = _allTemplates.Where(Function(t) Not t.IsDynamic).ToDictionary(Function(t) t.ID)
            _dynamicTemplateList = _allTemplates.Where(Function(t) t.IsDynamic).ToDictionary(Function(t) t.ID)
        End Sub

        Public Sub UpdateListsAndSave() Implements ITemplateList.UpdateListsAndSave
            FillTemplateLists()
            Save()
        End Sub

        Public Sub Save() Implements ITemplateList.Save
            Call New TemplateListPersistence(Me).Save()
        End Sub

        Public Sub AddTemplateToList(template As Template) Implements ITemplateList.AddTemplateToList
            _allTemplates.Add(template)
            FillTemplateLists()
        End Sub

        Public Sub RemoveTemplateFromLists(template As Template) Implements ITemplateList.RemoveTemplateFromLists
            _allTemplates.Remove(template)
            FillTemplateLists()
        End Sub

        ''' <summary>
        ''' Swaps the template with its neighbour above or below; the first cannot go up nor the last
        ''' down.
        ''' </summary>
        Public Sub MoveTemplate(id As String, direction As ShiftDirection) Implements ITemplateList.MoveTemplate
            Dim index = _allTemplates.FindIndex(Function(t) t.ID = id)
            If index < 0 Then Return
            Dim newIndex = If(direction = ShiftDirection.Up, index - 1, index + 1)
            If newIndex < 0 OrElse newIndex >= _allTemplates.Count Then Return
            Dim template = _allTemplates(index)
            _allTemplates(index) = _allTemplates(newIndex)
            _allTemplates(newIndex) = template
            FillTemplateLists()
        End Sub

        Public Sub SetAsDefault(id As String) Implements ITemplateList.SetAsDefault
            GetTemplateListDefault().SetAsDefault(StaticTemplateListById(id))
        End Sub

        Public Function GetTemplateListDefault() As TemplateListDefault Implements ITemplateList.GetTemplateListDefault
            Return New TemplateListDefault(Me)
        End Function

        ''' <summary>
        ''' Creates the folder of a new dynamic template, lets createContent fill it (no presentation
        ''' is open for it, so the second argument is Nothing), then adds it to the list.
        ''' </summary>
        Public Sub CreateDynamicTemplate(name As String, description As String, createContent As Action(Of Template, Presentation), saveList As Boolean)
            Dim id = TemplateListHelper.BuildTemplateId(name)
            Dim filePath = Path.Combine(FileSystem.PowerPointTemplates(True), id, PotxTemplateFileName)
            Dim template = TemplateListHelper.CreateEmptyTemplateAndFolder(name, id, description, True, filePath)
            createContent(template, Nothing)
            AddTemplateToList(template)
            If saveList Then UpdateListsAndSave()
        End Sub

        ''' <summary>
        ''' Stored templates carry no file manager: each one gets its folder's, under the templates
        ''' folder.
        ''' </summary>
        Friend Sub PopulateTemplatesWithFileManager()
            For Each template In _allTemplates
                Dim folder = Path.Combine(FileSystem.PowerPointTemplates(True), template.ID)
                template.FileManager = New TemplateFileManager(template.IsDynamic, folder, PotxTemplateFileName)
            Next
        End Sub

        ''' <summary>
        ''' One template a sub-folder of the templates folder holding a .potx or .pptx; a folder with
        ''' a wizard configuration is a dynamic template.
        ''' </summary>
        Private Sub ExtractListFromFolders()
            Dim templatesFolder = TemplateListHelper.GetTemplatesFolder()
            If templatesFolder Is Nothing Then Return
            For Each folder In templatesFolder.EnumerateDirectories().OrderBy(Function(d) d.Name)
                If Not folder.EnumerateFiles("*.potx").Concat(folder.EnumerateFiles("*.pptx")).Any() Then Continue For
                Dim isDynamic = File.Exists(Path.Combine(folder.FullName, WizardConfigurationFileName))
                Dim template As New Template(folder.Name, folder.Name, New TemplateFileManager(isDynamic, folder.FullName, PotxTemplateFileName), String.Empty) With {.IsDynamic = isDynamic}
                _allTemplates.Add(template)
            Next
            FillTemplateLists()
        End Sub
    End Class
End Namespace
