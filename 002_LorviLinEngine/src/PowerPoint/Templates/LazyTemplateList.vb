' Implements ITemplateList by forwarding every member to the instance returned by
' TemplateList.GetInstance(True). The instance is requested again on each member access instead of
' being stored, so each call works on whatever GetInstance returns at that moment. Only the change
' handler is held by this object.
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.PowerPoint.Templates.Repositories

Namespace PowerPoint.Templates
    Public Class LazyTemplateList
        Implements ITemplateList

        Public Sub New(templatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler)
            Me.TemplatesAndStylesChangeHandler = templatesAndStylesChangeHandler
        End Sub

        ''' <summary>
        ''' Will lazily initialize the list on each call. Do not use directly and keep a ref.
        ''' </summary>
        Private ReadOnly Property TemplateList As TemplateList
            Get
                Return TemplateList.GetInstance(True)
            End Get
        End Property

        ''' <summary>
        ''' Set once in the constructor and not handed to the underlying list.
        ''' </summary>
        Public ReadOnly Property TemplatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler Implements ITemplateList.TemplatesAndStylesChangeHandler

        ''' <summary>
        ''' Each forwarding call is independent: FillTemplateLists followed by Save makes two
        ''' separate GetInstance calls.
        ''' </summary>
        Public Sub FillTemplateLists() Implements ITemplateList.FillTemplateLists
            TemplateList.FillTemplateLists()
        End Sub

        Public Sub UpdateListsAndSave() Implements ITemplateList.UpdateListsAndSave
            TemplateList.UpdateListsAndSave()
        End Sub

        Public Sub Save() Implements ITemplateList.Save
            TemplateList.Save()
        End Sub

        Public Sub AddTemplateToList(template As Template) Implements ITemplateList.AddTemplateToList
            TemplateList.AddTemplateToList(template)
        End Sub

        Public Function GetTemplateListDefault() As TemplateListDefault Implements ITemplateList.GetTemplateListDefault
            Return TemplateList.GetTemplateListDefault()
        End Function

        Public Sub RemoveTemplateFromLists(template As Template) Implements ITemplateList.RemoveTemplateFromLists
            TemplateList.RemoveTemplateFromLists(template)
        End Sub

        Public Sub MoveTemplate(id As String, direction As ShiftDirection) Implements ITemplateList.MoveTemplate
            TemplateList.MoveTemplate(id, direction)
        End Sub

        Public Sub SetAsDefault(id As String) Implements ITemplateList.SetAsDefault
            TemplateList.SetAsDefault(id)
        End Sub

        ''' <summary>
        ''' Each read fetches the instance again and passes back the dictionary it exposes; nothing
        ''' is cached or copied here.
        ''' </summary>
        Public ReadOnly Property StaticTemplateListById As Dictionary(Of String, Template) Implements ITemplateList.StaticTemplateListById
            Get
                Return TemplateList.StaticTemplateListById
            End Get
        End Property

        Public ReadOnly Property DynamicTemplateList As Dictionary(Of String, Template) Implements ITemplateList.DynamicTemplateList
            Get
                Return TemplateList.DynamicTemplateList
            End Get
        End Property

        Public ReadOnly Property AllTemplates As List(Of Template) Implements ITemplateList.AllTemplates
            Get
                Return TemplateList.AllTemplates
            End Get
        End Property
    End Class
End Namespace
