Imports Newtonsoft.Json
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.PowerPoint.Templates.Repositories

Namespace PowerpointToolbox.Templates
    ''' <summary>
    ''' The PowerPoint templates of this installation in the order the user sees them, saved by
    ''' TemplateListPersistence (TemplateList.bin and TemplateList.json in the templates folder).
    ''' Each template lives in its own folder, named by its ID, under that folder.
    ''' </summary>
    <Serializable>
    <Common.Attributes.SerializedIn("TemplateList", Common.Attributes.Method.Document, "")>
    Public Class TemplateList
        Inherits Common.Serialization.ConfigurationVersionDTO
        Implements ITemplateList

        Public Const TemplateFileName As String = "LorviLinTemplate.potx"

        Private Shared _instance As TemplateList

        Public Property AllTemplates As New List(Of Template) Implements ITemplateList.AllTemplates

        <NonSerialized> Private _staticTemplateListById As Dictionary(Of String, Template)
        <NonSerialized> Private _dynamicTemplateList As Dictionary(Of String, Template)

        ''' <summary>
        ''' With reload, the list is read again from its files (an empty list when there are none);
        ''' otherwise the list read last is kept.
        ''' </summary>
        Public Shared Function GetInstance(Optional reload As Boolean = False) As TemplateList
            If reload OrElse _instance Is Nothing Then _instance = LoadOrCreate()
            Return _instance
        End Function

        Public Shared Function GetAllTemplates(reload As Boolean) As List(Of Template)
            Return GetInstance(reload).AllTemplates
        End Function

        Private Shared Function LoadOrCreate() As TemplateList
            If Not IO.File.Exists(TemplateListPersistence.BinFilePath) AndAlso
               Not IO.File.Exists(IO.Path.ChangeExtension(TemplateListPersistence.BinFilePath, ".json")) Then
                Return New TemplateList()
            End If
            Try
                Return TemplateListPersistence.Load()
            Catch ex As Exception
                Log.Error("Loading the template list failed, starting from an empty list", ex)
                Return New TemplateList()
            End Try
        End Function

        <JsonIgnore>
        Public ReadOnly Property TemplatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler Implements ITemplateList.TemplatesAndStylesChangeHandler
            Get
                Return OfficeAddin.TemplatesAndStylesChange.TemplatesAndStylesChangeHandler.Instance
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property StaticTemplateListById As Dictionary(Of String, Template) Implements ITemplateList.StaticTemplateListById
            Get
                If _staticTemplateListById Is Nothing Then FillTemplateLists()
                Return _staticTemplateListById
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property DynamicTemplateList As Dictionary(Of String, Template) Implements ITemplateList.DynamicTemplateList
            Get
                If _dynamicTemplateList Is Nothing Then FillTemplateLists()
                Return _dynamicTemplateList
            End Get
        End Property

        ''' <summary>
        ''' Sorts AllTemplates into the static and the dynamic templates, each keyed by ID.
        ''' </summary>
        Public Sub FillTemplateLists() Implements ITemplateList.FillTemplateLists
            _staticTemplateListById = AllTemplates.Where(Function(t) Not t.IsDynamic).ToDictionary(Function(t) t.ID)
            _dynamicTemplateList = AllTemplates.Where(Function(t) t.IsDynamic).ToDictionary(Function(t) t.ID)
        End Sub

        ''' <summary>
        ''' Gives each template read from the files its file manager, from its folder.
        ''' </summary>
        Public Sub PopulateTemplatesWithFileManager()
            Dim templatesFolder = Common.Config.FileSystem.PowerPointTemplates(True)
            For Each template In AllTemplates
                template.FileManager = New TemplateFileManager(template.IsDynamic, IO.Path.Combine(templatesFolder, template.ID), TemplateFileName)
            Next
        End Sub

        Public Sub UpdateListsAndSave() Implements ITemplateList.UpdateListsAndSave
            FillTemplateLists()
            Save()
        End Sub

        Public Sub Save() Implements ITemplateList.Save
            Dim persistence As New TemplateListPersistence(Me)
            persistence.Save()
        End Sub

        Public Sub AddTemplateToList(template As Template) Implements ITemplateList.AddTemplateToList
            AllTemplates.Add(template)
            FillTemplateLists()
        End Sub

        Public Sub RemoveTemplateFromLists(template As Template) Implements ITemplateList.RemoveTemplateFromLists
            AllTemplates.RemoveAll(Function(t) t.ID = template.ID)
            FillTemplateLists()
        End Sub

        Public Function GetTemplateListDefault() As TemplateListDefault Implements ITemplateList.GetTemplateListDefault
            Return New TemplateListDefault(Me)
        End Function

        ''' <summary>
        ''' Swaps the template with its neighbour; the first cannot go up nor the last down.
        ''' </summary>
        Public Sub MoveTemplate(id As String, direction As ShiftDirection) Implements ITemplateList.MoveTemplate
            Dim index = AllTemplates.FindIndex(Function(t) t.ID = id)
            If index < 0 Then Return
            Dim otherIndex = If(direction = ShiftDirection.Up, index - 1, index + 1)
            If otherIndex < 0 OrElse otherIndex >= AllTemplates.Count Then Return
            Dim moved = AllTemplates(index)
            AllTemplates(index) = AllTemplates(otherIndex)
            AllTemplates(otherIndex) = moved
            FillTemplateLists()
            TemplatesAndStylesChangeHandler.SignalPowerPointTemplatesOrderHasChanged()
        End Sub

        Public Sub SetAsDefault(id As String) Implements ITemplateList.SetAsDefault
            GetTemplateListDefault().SetAsDefault(StaticTemplateListById(id))
            TemplatesAndStylesChangeHandler.SignalPowerPointDefaultTemplateHasChanged()
        End Sub

        ''' <summary>
        ''' Makes the folder of a new dynamic template, lets createFiles fill it from the active
        ''' presentation, and adds the template to the list (saved when asked).
        ''' </summary>
        Public Sub CreateDynamicTemplate(name As String, description As String,
                                         createFiles As Action(Of Template, MsPowerPoint.Presentation), save As Boolean)
            Dim id = TemplateListHelper.BuildTemplateId(name)
            Dim folder = IO.Path.Combine(Common.Config.FileSystem.PowerPointTemplates(True), id)
            Dim template = TemplateListHelper.CreateEmptyTemplateAndFolder(name, id, description, True, IO.Path.Combine(folder, TemplateFileName))
            createFiles(template, Engine.PowerPoint.Application.ActivePresentation)
            AddTemplateToList(template)
            If save Then
                UpdateListsAndSave()
                TemplatesAndStylesChangeHandler.SignalPowerPointTemplatesOutOfDate()
            End If
        End Sub
    End Class
End Namespace
