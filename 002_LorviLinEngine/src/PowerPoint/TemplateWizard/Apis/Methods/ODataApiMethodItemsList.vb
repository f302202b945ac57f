' Fetches a list of items from an OData endpoint for the template wizard, and adds a helper that
' joins several item members into one new member. The list class builds its URL from the base URL,
' OData root and route. It turns wizard field values into scalar and list parameters, merges them
' with the selected fields into query parameters, sends a GET and turns the JSON into string
' dictionaries.
Imports System.Net.Http
Imports System.Security.Authentication
Imports System.Threading.Tasks
Imports LorviLin.Common.Collections
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Loggers
Imports LorviLin.Common.Network.WebRequest

Namespace PowerPoint.TemplateWizard.Apis.Methods
    Public Class ODataApiMethodItemsList
        Inherits ApiMethodItemsListBase

        Private ReadOnly _baseUrl As String
        Private ReadOnly _oDataRoot As String
        Private ReadOnly Property Route As String
        Private ReadOnly _selectedFields As HashSet(Of String)

        Public Sub New(apiDto As ApiDTO, methodDto As ApiMethodDTO, url As String, interceptors As IEnumerable(Of IHttpInterceptor))
            MyBase.New(apiDto, methodDto, interceptors)

            _baseUrl = url
            _oDataRoot = apiDto.ODataRoot
            Me.Route = methodDto.Route

            If methodDto.Members IsNot Nothing Then
                ' Key and display members are kept only if IsApiField accepts them, and the
                ' method's members follow. The set drops duplicates: Id, Name plus Name, City
                ' gives Id, Name, City. When Members is Nothing, the set stays empty, so even key
                ' and display are not selected.
                _selectedFields = {KeyMember, DisplayMember}.Where(AddressOf IsApiField).Concat(methodDto.Members).ToHashSet
            Else
                _selectedFields = New HashSet(Of String)
            End If
        End Sub

        Protected Overrides Function GetFullRoute() As String
            ' Parts are joined in the order base URL, OData root, route.
            Return PathHelper.Combine(New String() {_baseUrl, _oDataRoot, Me.Route})
        End Function

        Protected Overrides Function DeserializeItems(json As String) As List(Of Dictionary(Of String, String))
            Return ODataQueryHelper.DeserializeResponse(json)
        End Function

        Protected Overrides Async Function GetJsonResponseAsync(webRequestWrapper As IHttpClientWrapper, wizardFieldValuesById As Dictionary(Of String, String)) As Task(Of String)
            ' The same input parameters are read twice, once as single values and once as lists.
            Dim itemParameters As Dictionary(Of String, String) = ApiMethodHelper.GetScalarParameters(Me.InputParameters, wizardFieldValuesById)
            Dim itemsParameters As Dictionary(Of String, List(Of String)) = ApiMethodHelper.GetListParameters(Me.InputParameters, wizardFieldValuesById)

            Dim queryParameters As Dictionary(Of String, String) = ODataQueryHelper.BuildQueryParameters(itemParameters, itemsParameters, _selectedFields)
            Return Await ApiMethodHelper.GetJsonResponseWithGetAsync(GetFullRoute(), webRequestWrapper, queryParameters, Me.ApiId)
        End Function

    End Class

    Public Class MembersConcatenation
        Public ReadOnly Name As String
        Private ReadOnly _concatSeparator As String
        Private ReadOnly _membersToConcat As List(Of String)

        ''' <summary>
        ''' The layout is name, then separator, then members. For example, Full, "-", First, Last. A
        ''' list shorter than two elements fails on indexing.
        ''' </summary>
        Public Sub New(parameters As List(Of String))
            Me.Name = parameters(0)
            _concatSeparator = parameters(1)
            _membersToConcat = parameters.GetRange(2, parameters.Count - 2)
        End Sub

        Public Sub AddInto(item As Dictionary(Of String, String))
            ' Every member is checked before anything is written, so a missing member leaves the
            ' item unchanged.
            _membersToConcat.ForEach(
                Sub(member)
                    If Not item.ContainsKey(member) Then
                        Throw New TemplateWizardException(
                            $"Template Wizard Configuration: member {member} not found for concatMember in members list {String.Join(", ", item.Keys)}")
                    End If
                End Sub)
            Dim concatenatedMembersValue As String = String.Join(_concatSeparator, _membersToConcat.Select(Function(member) item(member)))
            ' This overwrites any existing entry with that name. With First=A and Last=B, Full
            ' becomes "A-B".
            item(Me.Name) = concatenatedMembersValue
        End Sub
    End Class

End Namespace
