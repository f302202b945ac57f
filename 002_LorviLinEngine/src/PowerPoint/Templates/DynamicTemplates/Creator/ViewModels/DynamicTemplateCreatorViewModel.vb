' Backs a dialog that builds a dynamic template configuration. The creator view model wraps a
' ConfigurationDTO and shows its text and shape variables as per-item view models. On save it
' writes the user's choices back into that DTO and raises CloseOk. Editing wizard fields opens a
' modal editor whose view model wraps each field in a FieldViewModel. Only when that dialog
' returns True are the fields with an Id turned back into DTOs and set as the configuration's
' list.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.Templates.DynamicTemplates.Creator.Views
Imports LorviLin.Engine.PowerPoint.TemplateWizard
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ShapeFromLibraryVariables
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ShapeVariables
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.Templates.DynamicTemplates.Creator.ViewModels
    Public Class DynamicTemplateCreatorViewModel
        Inherits NotifyPropertyChangedBase

        ''' <summary>
        ''' Text variable view models are built from each text variable DTO, while shape variable
        ''' view models receive only the id and start with IsFromLibrary set to False.
        ''' </summary>
        Public Sub New(ByVal configurationDTO As TemplateWizard.ConfigurationDTO)
            MyClass._Configuration = configurationDTO
            MyClass._TextVariables = configurationDTO.TextVariables.Select(Function(tv) New TextVariableViewModel(tv)).ToList()
            MyClass._ShapeVariables = configurationDTO.ShapeVariables.Select(Function(sv) New ShapeVariableViewModel(sv.Id)).ToList()
        End Sub

#Region "Properties"


        Public Property Name As String = String.Empty
        Public Property Description As String = String.Empty
        Public ReadOnly Property Configuration As ConfigurationDTO
        Public ReadOnly Property TextVariables As List(Of TextVariableViewModel)
        Public ReadOnly Property ShapeVariables As List(Of ShapeVariableViewModel)
        Public Property NeedTemplateSelector As Boolean
        Public Property NeedConfigList As Boolean

        ''' <summary>
        ''' Reads straight through to the configuration, so the change notification raised after
        ''' OnEditFields makes bindings pick up the replacement list.
        ''' </summary>
        Public ReadOnly Property WizardFields As List(Of WizardFieldDTO)
            Get
                Return Configuration.WizardFields
            End Get
        End Property
        Public Property SaveCommand As ICommand = New ActionCommand(AddressOf OnSave, True, "Dynamic Template Creator save")
        Public Property EditFieldsCommand As ICommand = New ActionCommand(AddressOf OnEditFields, True, "Dynamic Template Creator edit fields")

#End Region

#Region "Methods"

        ''' <summary>
        ''' The editor receives the current list, and the configuration is replaced only when the
        ''' dialog result is True. A False or Nothing result leaves the configuration untouched.
        ''' </summary>
        Private Sub OnEditFields()
            Dim viewModel = New WizardFieldsEditorViewModel(_Configuration.WizardFields)
            Dim view = New WizardFieldsEditor(viewModel)
            Dim result = view.SaferShowDialogWithOwner(Nothing)
            If result.HasValue AndAlso result Then
                _Configuration.WizardFields = viewModel.GetFields()
                NotifyPropertyChanged("WizardFields")
            End If
        End Sub

        Public Event CloseOk As EventHandler

        ''' <summary>
        ''' An empty or Nothing name shows a message and returns before anything is written or
        ''' CloseOk is raised. Otherwise the configuration is updated first, so CloseOk handlers see
        ''' its final state.
        ''' </summary>
        Private Sub OnSave()
            If String.IsNullOrEmpty(Name) Then
                UserDialog.ShowMessageBox("Please enter a name for the template", "Template has no name")
                Return
            End If

            UpdateConfiguration()

            RaiseEvent CloseOk(Me, Nothing)
        End Sub

        Private Sub UpdateConfiguration()
            UpdateShapeVariables()
            UpdateTemplateSelector()
        End Sub

        ''' <summary>
        ''' Ids of variables flagged as from library are removed from ShapeVariables and become a
        ''' fresh ShapeFromLibraryVariables list, each entry with no inputs and an empty
        ''' computation. For example, with variables A, B and C and only B flagged, ShapeVariables
        ''' keeps A and C and the library list holds just B. Earlier library entries are always
        ''' discarded, and with nothing flagged the library list becomes empty rather than Nothing.
        ''' </summary>
        Private Sub UpdateShapeVariables()
            Dim newShapeVariablesIds = ShapeVariables.Where(Function(sv) sv.IsFromLibrary).Select(Function(sv) sv.ShapeVariableId).ToList()
            Configuration.ShapeVariables.RemoveAll(Function(sv) newShapeVariablesIds.Contains(sv.Id))

            Configuration.ShapeFromLibraryVariables = newShapeVariablesIds.Select(Function(id) New ShapeFromLibraryVariableDTO() With {
                    .Id = id,
                    .Inputs = New List(Of InputDTO),
                    .Logic = ConfigurationSamples.CreateEmptyVariableComputation()
                }).ToList()
        End Sub

        ''' <summary>
        ''' Both settings overwrite the configuration on every save. A checked flag replaces any
        ''' existing selector or config lists with the sample ones, and an unchecked flag sets them
        ''' to Nothing.
        ''' </summary>
        Private Sub UpdateTemplateSelector()
            If NeedTemplateSelector Then
                Configuration.DynamicTemplateSelector = ConfigurationSamples.CreateBasicTemplateSelector()
            Else
                Configuration.DynamicTemplateSelector = Nothing
            End If

            If NeedConfigList Then
                ' Builds a single sample list with two placeholder items. It becomes the only
                ' entry in ConfigLists.
                Dim configList = New ConfigListDTO() With {
                    .Id = "SampleList",
                    .Items = New List(Of WizardListItemDTO)
                    }
                configList.Items.Add(New WizardListItemDTO() With {
                                     .Key = "item1",
                                     .DisplayName = "sample item 1"
                                     })
                configList.Items.Add(New WizardListItemDTO() With {
                                     .Key = "item2",
                                     .DisplayName = "sample item 2"
                                     })
                Configuration.ConfigLists = New List(Of ConfigListDTO) From {
                    configList
                    }
            Else
                Configuration.ConfigLists = Nothing
            End If
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Edits, additions and deletions happen on FieldViewModel wrappers, so they reach a DTO list
    ''' only when the owner calls GetFields.
    ''' </summary>
    Public Class WizardFieldsEditorViewModel
        Inherits NotifyPropertyChangedBase

        Public Sub New(ByVal fields As List(Of WizardFieldDTO))
            _Fields = fields.Select(Function(f) New FieldViewModel(f)).ToObservableCollection()
        End Sub

#Region "Properties"
        Public ReadOnly Property Fields As ObservableCollection(Of FieldViewModel)
        Public ReadOnly Property AddFieldCommand As ICommand = New ActionCommand(AddressOf OnAddField, True, "Wizard fields editor add field")
        Public ReadOnly Property OkCommand As ICommand = New ActionCommand(AddressOf OnOk, True, "Close wizard fields editor")
        Public ReadOnly Property DeleteCommand As ICommand = New ActionCommand(AddressOf RemoveField, True, "Remove a wizard field from list")
#End Region

#Region "Methods"
        ''' <summary>
        ''' Fields whose Id is Nothing or empty are dropped. For example, rows with ids "a", "" and
        ''' "b" yield two DTOs, in that order.
        ''' </summary>
        Public Function GetFields() As List(Of WizardFieldDTO)
            Return _Fields.Where(Function(f) f.IsValid()).Select(Function(f) f.ToDto()).ToList()
        End Function

        ''' <summary>
        ''' The new row is appended to Fields, and GetFields will leave it out unless it is given an
        ''' Id.
        ''' </summary>
        Private Sub OnAddField()
            Fields.Add(New FieldViewModel(New WizardFieldDTO()))
        End Sub

        Public Event CloseOk As EventHandler
        Private Sub OnOk()
            RaiseEvent CloseOk(Me, Nothing)
        End Sub

        ''' <summary>
        ''' The command parameter is cast with CType, so an argument that is not a FieldViewModel
        ''' throws InvalidCastException.
        ''' </summary>
        Private Sub RemoveField(ByVal fieldAsObject As Object)
            Dim field = CType(fieldAsObject, FieldViewModel)
            _Fields.Remove(field)
        End Sub

#End Region
    End Class

    ''' <summary>
    ''' Copies the DTO's values into bindable properties. The content provider is always wrapped,
    ''' even for control types that do not use one, so it stays available when ControlType changes.
    ''' </summary>
    Public Class FieldViewModel
        Inherits NotifyPropertyChangedBase

        Public Sub New(ByVal field As WizardFieldDTO)
            Id = field.Id
            Label = field.Label
            ControlType = field.ControlType
            ContentProvider = New ContentProviderViewModel(field.ContentProvider)
            InitialValue = field.InitialValue
            IsOptional = field.IsOptional
        End Sub

#Region "Properties"
        Public Property Id As String
        Public Property Label As String

        ''' <summary>
        ''' Also raises HasContentProvider, because that property is computed from ControlType and
        ''' would otherwise show a stale value.
        ''' </summary>
        Public Property ControlType As ControlTypes
            Get
                Return _controlType
            End Get
            Set(ByVal value As ControlTypes)
                _controlType = value
                NotifyPropertiesChanged("ControlType", "HasContentProvider")
            End Set
        End Property

        Public Property ContentProvider As ContentProviderViewModel
        Public Property InitialValue As String
        Public Property IsOptional As Boolean
        ''' <summary>
        ''' The control types that carry a content provider. Both HasContentProvider and ToDto check
        ''' against this list, so changing it affects what is shown and what is saved.
        ''' </summary>
        Private ReadOnly _typesHavingContentProvider As New List(Of ControlTypes) From {ControlTypes.ComboBox, ControlTypes.HierarchicalPairs, ControlTypes.SearchBar, ControlTypes.SearchBarMultiSelection}
        Private _controlType As ControlTypes

        Public ReadOnly Property HasContentProvider As Boolean
            Get
                Return _typesHavingContentProvider.Contains(ControlType)
            End Get
        End Property

        ''' <summary>
        ''' The fixed set of content provider kinds offered for selection on a field.
        ''' </summary>
        Public ReadOnly Property ContentProviderTypesForField As List(Of ContentProviderTypes) = New List(Of ContentProviderTypes) From {ContentProviderTypes.FromApi, ContentProviderTypes.FromTwoApiMethods, ContentProviderTypes.FromConfigList, ContentProviderTypes.FromCsvFile}
#End Region

#Region "Methods"
        Public Function IsValid() As Boolean
            Return Not String.IsNullOrEmpty(Id)
        End Function

        ''' <summary>
        ''' The content provider is added only when the current control type is in the content
        ''' provider list. A field switched to, say, a type outside that list leaves ContentProvider
        ''' unset on the DTO.
        ''' </summary>
        Public Function ToDto() As WizardFieldDTO
            Dim fieldDto = New WizardFieldDTO() With {
                .Id = Id,
                .Label = Label,
                .ControlType = ControlType,
                .InitialValue = InitialValue,
                .IsOptional = IsOptional
                }

            If _typesHavingContentProvider.Contains(ControlType) Then
                fieldDto.ContentProvider = ContentProvider.ToDto()
            End If

            Return fieldDto
        End Function
#End Region
    End Class

    ''' <summary>
    ''' Does not inherit NotifyPropertyChangedBase, so setting IsFromLibrary in code raises no
    ''' change notification. UpdateShapeVariables reads the flag at save time.
    ''' </summary>
    Public Class ShapeVariableViewModel

        Public Sub New(ByVal shapeVariableId As String)
            _ShapeVariableId = shapeVariableId
            MyClass.IsFromLibrary = False
        End Sub

#Region "Properties"
        Public ReadOnly Property ShapeVariableId As String
        Public Property IsFromLibrary As Boolean
#End Region
    End Class
End Namespace
