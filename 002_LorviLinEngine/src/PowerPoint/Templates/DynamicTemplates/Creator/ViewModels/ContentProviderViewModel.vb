' Edits a content provider's type and its ordered parameter list for the template creator, and
' converts the result back to a ContentProviderDTO. A shared table gives one description for each
' expected parameter position of each provider type. Changing ProviderType rebuilds Parameters as
' blank values paired with those descriptions. Descriptions that begin with the optional tag mark
' parameters that may be left out, and the shared counting functions use that tag to split
' mandatory counts from optional ones.
Imports System.Collections.ObjectModel
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.Templates.DynamicTemplates.Creator.ViewModels
    ''' <summary>
    ''' Pairs an editable parameter value with a fixed description of what that position expects.
    ''' </summary>
    Public Class ContentProviderParameterViewModel

        Public Property Value As String

        Public ReadOnly Property Comment As String

        Public Sub New(value As String, comment As String)
            Me.Value = value
            Me._Comment = comment
        End Sub
    End Class

    Public Class ContentProviderViewModel
        Inherits NotifyPropertyChangedBase

        Private Const OptionalCommentTag As String = "[Optional]"

        Private _providerType As ContentProviderTypes

        ''' <summary>
        ''' Entries are positional: the Nth description belongs to the Nth parameter, so reordering
        ''' them changes which label sits beside each value. A type absent from this table gets an
        ''' empty parameter list, and the counting functions throw for it.
        ''' </summary>
        Private Shared ReadOnly ProviderParametersDescription As Dictionary(Of ContentProviderTypes, String()) = New Dictionary(Of ContentProviderTypes, String()) From
            {
                {ContentProviderTypes.FromApi, New String() {"id of the API", "route for the request", SetOptional("Very optional, used by the searchBarMultiSelection only to simulate a wizardField returning all the selected display names")}},
                {ContentProviderTypes.FromTwoApiMethods, New String() {"id of the API", "main API route", "sub API route", "name of the main key", "name of the sub key", "id of a simulated wizardField returning the sub key if one is selected, or the main key if no sub key is selected"}},
                {ContentProviderTypes.FromConfigList, New String() {"id of a configList defined in the same file"}},
                {ContentProviderTypes.FromCsvFile, New String() {"path of the CSV file", "delimiter used in the CSV file. It is usually ; in french documents and , in english documents", "column name from the CSV file that will be used as a key", "column name from the CSV file that will be displayed in the wizard field list", SetOptional("It is not needed when the contentProvider is used to populate a wizard field list. It is needed when the contentProvider is used with a textVariable or a slideCloneVariable to give the ID of the wizard field providing the input data")}}
                }

        Public Property ProviderType As ContentProviderTypes
            Get
                Return _providerType
            End Get
            Set
                ' Setting the type already held returns early, so Parameters is not rebuilt and
                ' the values already entered survive.
                If _providerType = Value Then
                    Return
                End If

                _providerType = Value

                If ProviderParametersDescription.ContainsKey(_providerType) Then
                    Parameters = ProviderParametersDescription(_providerType).Select(Function(comment) New ContentProviderParameterViewModel(String.Empty, comment)).ToObservableCollection()
                Else
                    Parameters = New ObservableCollection(Of ContentProviderParameterViewModel)()
                End If

                NotifyPropertiesChanged("ProviderType", "Parameters")
            End Set
        End Property

        Public Property Parameters As ObservableCollection(Of ContentProviderParameterViewModel)

        Public Sub New(contentProvider As ContentProviderDTO)
            ' Going through the property setter seeds Parameters with blank entries for the type,
            ' and the DTO's own values, when present, replace them below.
            ProviderType = If(contentProvider Is Nothing, ContentProviderTypes.FromConfigList, contentProvider.ProviderType)

            If contentProvider?.Parameters IsNot Nothing Then
                Parameters = contentProvider.Parameters _
                    .Select(Function(p) New ContentProviderParameterViewModel(p, "hello")) _
                    .ToObservableCollection()
            End If
        End Sub

        Public Function ToDto() As ContentProviderDTO
            Return New ContentProviderDTO With {
                .ProviderType = Me.ProviderType,
                .Parameters = Me.Parameters.Select(Function(p) p.Value).ToList()
            }
        End Function

        Private Shared Function SetOptional(comment As String) As String
            ' Prefixes the tag and a space, which IsOptional later detects with a prefix test.
            Return $"{OptionalCommentTag} {comment}"
        End Function

        Private Shared Function IsOptional(comment As String) As Boolean
            Return comment.StartsWith(OptionalCommentTag)
        End Function

        Friend Shared Function GetNumberOfMandatoryParameters(contentProviderType As ContentProviderTypes) As Integer
            ' Example: FromCsvFile has five descriptions and only the last is tagged optional,
            ' giving 4 mandatory and 1 optional; FromApi gives 2 and 1.
            Return ProviderParametersDescription(contentProviderType).Count(Function(c) Not IsOptional(c))
        End Function

        Friend Shared Function GetNumberOfOptionalParameters(contentProviderType As ContentProviderTypes) As Integer
            Return ProviderParametersDescription(contentProviderType).Count(Function(c) IsOptional(c))
        End Function
    End Class
End Namespace
