' Base wizard field that copies id, label, initial value, optional flag and content provider from
' a WizardFieldDTO and serves them as the field's user input. Subclasses pass the option keys they
' understand through the protected constructor. Any DTO option key outside that set is logged as
' an error but does not stop construction. Subclasses override CreateViewModel to supply their own
' view model type.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging

Namespace PowerPoint.TemplateWizard.WizardFields
    Public Class WizardField
        Implements IWizardField

        Public Sub New(fieldDTO As WizardFieldDTO, Optional contentProvider As ContentProviders.IContentProvider = Nothing)
            ' The public constructor supports no options, so every option present in the DTO is
            ' reported as unsupported.
            Me.New(fieldDTO, contentProvider, New HashSet(Of String)())
        End Sub

        Protected Sub New(fieldDTO As WizardFieldDTO, contentProvider As ContentProviders.IContentProvider,
                          supportedOptions As HashSet(Of String))
            _Id = fieldDTO.Id
            _Label = fieldDTO.Label
            ' Value is settable, so the initial value from the DTO can later be replaced by user
            ' input.
            Value = fieldDTO.InitialValue
            _ContentProvider = contentProvider
            _IsOptional = fieldDTO.IsOptional

            ' This check runs after all properties are set, and TypeName(Me) names the runtime
            ' subclass even though the base constructor is running.
            WarnIfUnsupportedOptions(fieldDTO.Options, supportedOptions)
        End Sub

        Public Overridable Function CreateViewModel() As UI.ViewModel.WizardFieldViewModel Implements IWizardField.CreateViewModel
            Return New UI.ViewModel.WizardFieldViewModel(Me)
        End Function


        Private Sub WarnIfUnsupportedOptions(options As FieldOptionsDTO, supportedOptions As HashSet(Of String))
            If options Is Nothing Then
                Return
            End If

            ' Example: with option keys a and b and a supported set holding only a, the list is
            ' [b] and one error is logged.
            Dim unsupportedOptions = options.Select(Function(kvp) kvp.Key) _
                .Where(Function(o) Not supportedOptions.Contains(o)).ToList()
            If unsupportedOptions.Any() Then
                Log.Error($"Template Wizard: unsupported options {unsupportedOptions.Dump()} for {TypeName(Me)}")
            End If
        End Sub

#Region "IWizardField"
        Public ReadOnly Property Id As String Implements IWizardField.Id
        Public ReadOnly Property Label As String Implements IWizardField.Label
        ''' <summary>
        ''' Ignored is not read from the DTO, so it starts False.
        ''' </summary>
        Public Property Ignored As Boolean Implements IUserInput.Ignored
        Public ReadOnly Property ContentProvider As ContentProviders.IContentProvider Implements IWizardField.ContentProvider
        Public ReadOnly Property IsOptional As Boolean Implements IWizardField.IsOptional
        Public Property Value As String Implements IUserInput.Value
#End Region

    End Class
End Namespace
