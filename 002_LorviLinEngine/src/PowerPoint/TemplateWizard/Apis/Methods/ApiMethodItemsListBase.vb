Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs

Namespace PowerPoint.TemplateWizard.Apis.Methods
    ''' <summary>
    ''' A web service method that answers a list of items. Each item gets the members joined from
    ''' others that the configuration declares; its key member and display member make the wizard's
    ''' list items, and the values of a text variable come from the first item answered.
    ''' </summary>
    Public MustInherit Class ApiMethodItemsListBase
        Implements IApiMethod

        Private ReadOnly _interceptors As IEnumerable(Of IHttpInterceptor)
        Private ReadOnly _concatenations As List(Of MembersConcatenation)

        Public ReadOnly Property RouteName As String Implements IApiMethod.RouteName
        Public ReadOnly Property WizardFieldListItems As New List(Of WizardListItem)
        Protected ReadOnly Property ApiId As String
        Protected ReadOnly Property InputParameters As List(Of ApiParameterDTO)
        Protected ReadOnly Property KeyMember As String
        Protected ReadOnly Property DisplayMember As String

        Protected Sub New(apiDto As ApiDTO, methodDto As ApiMethodDTO, interceptors As IEnumerable(Of IHttpInterceptor))
            _interceptors = interceptors
            RouteName = methodDto.Id
            ApiId = apiDto.Id
            InputParameters = If(methodDto.InputParameters, New List(Of ApiParameterDTO))
            KeyMember = methodDto.KeyMember
            DisplayMember = If(methodDto.DisplayMember, methodDto.KeyMember)
            _concatenations = If(methodDto.ConcatMembers, New List(Of List(Of String))).Select(Function(parameters) New MembersConcatenation(parameters)).ToList()
        End Sub

        Protected MustOverride Function GetFullRoute() As String
        Protected MustOverride Function DeserializeItems(json As String) As List(Of Dictionary(Of String, String))
        Protected MustOverride Function GetJsonResponseAsync(webRequestWrapper As IHttpClientWrapper, wizardFieldValuesById As Dictionary(Of String, String)) As Task(Of String)

        ''' <summary>
        ''' False for a member that is joined here from others, which the service does not know.
        ''' </summary>
        Protected Function IsApiField(member As String) As Boolean
            Return Not String.IsNullOrEmpty(member) AndAlso Not _concatenations.Any(Function(concatenation) concatenation.Name = member)
        End Function

        Public Async Function GetItemsAsync(wizardFieldValuesById As Dictionary(Of String, String), Optional requestWrapper As IHttpClientWrapper = Nothing) As Task(Of List(Of ItemMembersValueByName))
            Dim webRequestWrapper = HttpClientWrapperHelper.GetConfiguredClientHandler(_interceptors, requestWrapper)
            Dim json = Await GetJsonResponseAsync(webRequestWrapper, wizardFieldValuesById)
            Dim items = DeserializeItems(json).Select(Function(item) New ItemMembersValueByName(item)).ToList()
            For Each item In items
                _concatenations.ForEach(Sub(concatenation) concatenation.AddInto(item))
            Next
            Return items
        End Function

        Public Async Function GetWizardListItemsAsync(wizardFieldValuesById As Dictionary(Of String, String), Optional requestWrapper As IHttpClientWrapper = Nothing) As Task(Of List(Of WizardListItem))
            Dim items = Await GetItemsAsync(wizardFieldValuesById, requestWrapper)
            Return items.Select(Function(item) New WizardListItem(GetMember(item, KeyMember), GetMember(item, DisplayMember), item)).ToList()
        End Function

        Public Function GetWizardFieldListItems() As List(Of WizardListItem) Implements IApiMethod.GetWizardFieldListItems
            Return WizardFieldListItems
        End Function

        Public Async Function UpdateContentAsync(wizardFieldValuesById As Dictionary(Of String, String), Optional requestWrapper As IHttpClientWrapper = Nothing) As Task Implements IApiMethod.UpdateContentAsync
            Dim items = Await GetWizardListItemsAsync(wizardFieldValuesById, requestWrapper)
            WizardFieldListItems.Clear()
            WizardFieldListItems.AddRange(items)
        End Function

        ''' <summary>
        ''' One value per member ("variable.member") of the first item answered; every member when
        ''' none is named.
        ''' </summary>
        Public Async Function GetSubstituteValuesByDynamicPartIdAsync(valuesByParameterName As Dictionary(Of String, String), textVariableId As String, members As List(Of String), Optional requestWrapper As IHttpClientWrapper = Nothing) As Task(Of InputValues) Implements IApiMethod.GetSubstituteValuesByDynamicPartIdAsync
            Dim items = Await GetItemsAsync(valuesByParameterName, requestWrapper)
            Dim item = items.FirstOrDefault()
            If item Is Nothing Then
                Throw New TemplateWizardUserException($"Template Wizard: API {ApiId} returned no item for {textVariableId}")
            End If
            Dim names = If(members, item.Keys.ToList())
            Dim values As New InputValues()
            For Each member In names
                values($"{textVariableId}.{member}") = GetMember(item, member)
            Next
            Return values
        End Function

        Public Overrides Function ToString() As String
            Return GetFullRoute()
        End Function

        Private Function GetMember(item As ItemMembersValueByName, member As String) As String
            Dim value As String = Nothing
            If member IsNot Nothing AndAlso item.TryGetValue(member, value) Then Return value
            Throw New TemplateWizardException($"Template Wizard Configuration: member {member} not found in the items of API {ApiId}")
        End Function
    End Class
End Namespace
