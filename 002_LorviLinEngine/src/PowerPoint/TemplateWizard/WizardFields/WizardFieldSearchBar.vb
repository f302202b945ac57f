' Search bar wizard field that behaves as a plain WizardField, carries its own FieldUpdateStatus
' for IWizardFieldWithList, and produces a WizardFieldSearchBarViewModel.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.UI.ViewModel

Namespace PowerPoint.TemplateWizard.WizardFields
    Public Class WizardFieldSearchBar
        Inherits WizardField
        Implements IWizardFieldWithList

        Private ReadOnly _Update As FieldUpdateStatus
        Public ReadOnly Property Update As FieldUpdateStatus Implements IWizardFieldWithList.Update
            Get
                Return _Update
            End Get
        End Property

        Public Sub New(fieldDTO As WizardFieldDTO,
                       Optional contentProvider As ContentProviders.IContentProvider = Nothing)
            ' No supported options are passed, so any configured option is logged as unsupported.
            MyBase.New(fieldDTO, contentProvider)

            _Update = New FieldUpdateStatus()
        End Sub

        Public Overrides Function CreateViewModel() As WizardFieldViewModel
            Return New WizardFieldSearchBarViewModel(Me)
        End Function
    End Class
End Namespace
