' Combo box field whose view model depends on two other fields, named by id, that act as its
' filters. It has no content provider and cannot build a view model by itself. Callers must use
' the overload that receives the already-built view models; it picks out the two filter fields and
' wraps each one with its keep-activated flag.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.UI.ViewModel

Namespace PowerPoint.TemplateWizard.WizardFields
    Public Class WizardFieldFilterComboBox
        Inherits WizardField
        Implements IWizardFieldWithList

        Private ReadOnly _firstFilterId As String
        Private ReadOnly _secondFilterId As String
        Private ReadOnly _keepFirstFilterActivated As Boolean
        Private ReadOnly _keepSecondFilterActivated As Boolean

        Public Sub New(fieldDTO As WizardFieldDTO, firstFilterId As String, secondFilterId As String, keepFirstFilterActivated As Boolean, keepSecondFilterActivated As Boolean)
            ' The content provider is always Nothing, and the base constructor gets no supported
            ' options.
            MyBase.New(fieldDTO, Nothing)

            _firstFilterId = firstFilterId
            _secondFilterId = secondFilterId
            _keepFirstFilterActivated = keepFirstFilterActivated
            _keepSecondFilterActivated = keepSecondFilterActivated
            _Update = New FieldUpdateStatus()
        End Sub

        Private ReadOnly _Update As FieldUpdateStatus
        Public ReadOnly Property Update As FieldUpdateStatus Implements IWizardFieldWithList.Update
            Get
                Return _Update
            End Get
        End Property

        Public Overrides Function CreateViewModel() As WizardFieldViewModel
            ' Always throws, because the filter view models are only reachable through the
            ' overload below.
            Throw New NotSupportedException()
        End Function

        Public Overloads Function CreateViewModel(viewModels As List(Of WizardFieldViewModel)) As WizardFieldViewModel
            Dim filters = viewModels.Where(
                Function(vm) vm.WizardField.Id = _firstFilterId OrElse vm.WizardField.Id = _secondFilterId
                )

            ' Exactly two matches are required. Equal first and second ids match one view model
            ' (count 1), and duplicate ids among the view models give more than two, so both cases
            ' throw.
            If filters.Count <> 2 Then
                Throw New TemplateWizardException("WizardFieldFilterComboBox is not correctly set. Please check your configuration file.")
            End If

            ' The filters keep the order of viewModels, not the configured id order, so filters(0)
            ' is whichever matching view model comes first and receives the first keep flag.
            Return New WizardFilterComboBoxViewModel(Me,
                                                     New ViewModelFilter(filters(0), _keepFirstFilterActivated),
                                                     New ViewModelFilter(filters(1), _keepSecondFilterActivated))
        End Function
    End Class
End Namespace
