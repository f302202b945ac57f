' Wizard field holding one choice from hierarchical main/sub pairs, with its own view model and
' update status. Besides Value, it publishes three extra named values: the main id, the sub id,
' and the sub id falling back to the main id. The key names for these values come from a
' ProviderFromTwoApiMethods content provider.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.UI.ViewModel

Namespace PowerPoint.TemplateWizard.WizardFields
    Public Class WizardFieldHierarchicalPairs
        Inherits WizardField
        Implements IWizardFieldWithList
        Implements IWizardFieldWithAdditionalValues

        Private ReadOnly _Update As FieldUpdateStatus
        Public ReadOnly Property Update As FieldUpdateStatus Implements IWizardFieldWithList.Update
            Get
                Return _Update
            End Get
        End Property

        Public Property SelectedPair As HierarchicalPair

        Public Sub New(fieldDTO As WizardFieldDTO,
                       Optional contentProvider As ContentProviders.IContentProvider = Nothing)
            MyBase.New(fieldDTO, contentProvider)

            _Update = New FieldUpdateStatus()
        End Sub

        Public Overrides Function CreateViewModel() As WizardFieldViewModel
            Return New WizardFieldHierarchicalPairsViewModel(Me)
        End Function

#Region "Additional values by Id"
        Public Function GetAdditionalValuesById() As Dictionary(Of String, String) Implements IWizardFieldWithAdditionalValues.GetAdditionalValuesById
            ' An empty provider contributes no additional values at all.
            If TypeOf ContentProvider Is ContentProviders.EmptyContentProvider Then
                Return New Dictionary(Of String, String)
            End If

            ' Every other provider must be a ProviderFromTwoApiMethods, because CType throws an
            ' InvalidCastException for any other type.
            Dim contentProviderApi = CType(ContentProvider, ContentProviders.ProviderFromTwoApiMethods)
            ' With no selection or an ignored field, all three keys are still emitted, each with
            ' an empty value.
            If String.IsNullOrEmpty(Value) OrElse Ignored Then
                Return New Dictionary(Of String, String) From {
                    {contentProviderApi.MainKey, String.Empty},
                    {contentProviderApi.SubKey, String.Empty},
                    {contentProviderApi.SubOrElseMainKey, String.Empty}
                }
            End If

            ' HierarchicalPairKey splits the stored Value into its main and sub ids.
            Dim selectedKey = New HierarchicalPairKey(Value)

            ' Example: when the parsed sub id is empty, the fallback is the main id; when the sub
            ' id is set, the fallback is the sub id.
            Dim subOrElseMainId = If(String.IsNullOrEmpty(selectedKey.SubId), selectedKey.MainId, selectedKey.SubId)

            Return New Dictionary(Of String, String) From {
                    {contentProviderApi.MainKey, selectedKey.MainId},
                    {contentProviderApi.SubKey, selectedKey.SubId},
                    {contentProviderApi.SubOrElseMainKey, subOrElseMainId}
                }
        End Function
#End Region

    End Class
End Namespace
