' Turns a ContentProviderDTO from configuration into a working IContentProvider by choosing the
' concrete provider from its ProviderType. Each provider is wired to the API methods, wizard
' fields, config lists and CV service given to the constructor. Build sends each type to its own
' Create method. Each Create method first checks the parameter count against the shared
' ParametersCountByContentProviderType table, then reads its parameters by position. Bad counts
' and unknown ids are raised as TemplateWizardException, which Build turns into a logged error and
' an EmptyContentProvider. BuildClonesProvider narrows Build to the types allowed as clone
' sources.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields

Namespace PowerPoint.TemplateWizard.ContentProviders

    Public Class ContentProviderFactory

        Implements IContentProviderFactory

        ''' <summary>
        ''' Allowed parameter counts per provider type as (mandatory, optional): a DTO is valid when
        ''' its count lies between mandatory and mandatory + optional. For example FromCsvFile (4,
        ''' 1) accepts 4 or 5 parameters, and FromCvPartner (2, 3) accepts 2 to 5. A type missing
        ''' from this table makes the two lookup methods at the bottom throw KeyNotFoundException.
        ''' </summary>
        Private Shared ReadOnly ParametersCountByContentProviderType As New Dictionary(Of ContentProviderTypes, ContentProviderParametersCount) From {
            {ContentProviderTypes.FromApi, New ContentProviderParametersCount(2, 1)},
            {ContentProviderTypes.FromConfigList, New ContentProviderParametersCount(1, 0)},
            {ContentProviderTypes.FromCsvFile, New ContentProviderParametersCount(4, 1)},
            {ContentProviderTypes.FromCvPartner, New ContentProviderParametersCount(2, 3)},
            {ContentProviderTypes.FromDate, New ContentProviderParametersCount(2, 0)},
            {ContentProviderTypes.FromPresentation, New ContentProviderParametersCount(0, 0)},
            {ContentProviderTypes.FromTwoApiMethods, New ContentProviderParametersCount(6, 0)},
            {ContentProviderTypes.FromWizardField, New ContentProviderParametersCount(1, 0)},
            {ContentProviderTypes.FromWizardFieldHierarchicalPair, New ContentProviderParametersCount(2, 1)},
            {ContentProviderTypes.Empty, New ContentProviderParametersCount(0, 0)}
        }

        ''' <summary>
        ''' Lookup tables and service supplied by the caller; the factory only reads them, keying
        ''' APIs, wizard fields and config lists by the ids that appear in DTO parameters.
        ''' </summary>
        Private ReadOnly _apisPerId As Dictionary(Of String, IApi)
        Private ReadOnly _wizardFieldsPerId As Dictionary(Of String, IUserInput)
        Private ReadOnly _cvPartnerService As CvPartner.ICvPartnerService
        Private ReadOnly _configListsPerId As Dictionary(Of String, List(Of WizardListItem))

        ''' <summary>
        ''' Keeps the references as given, so entries the caller adds to these dictionaries later
        ''' are visible to subsequent Build calls.
        ''' </summary>
        Public Sub New(apisPerId As Dictionary(Of String, IApi), wizardFieldsPerId As Dictionary(Of String, IUserInput), cvPartnerService As CvPartner.ICvPartnerService, configListsPerId As Dictionary(Of String, List(Of WizardListItem)))
            _apisPerId = apisPerId
            _wizardFieldsPerId = wizardFieldsPerId
            _cvPartnerService = cvPartnerService
            _configListsPerId = configListsPerId
        End Sub

        ''' <summary>
        ''' Returns Nothing for a null DTO, otherwise the provider for dto.ProviderType;
        ''' FromPresentation and Empty take no parameters and skip the count check.
        ''' </summary>
        Public Function Build(dto As ContentProviderDTO) As IContentProvider Implements IContentProviderFactory.Build
            If dto Is Nothing Then
                Return Nothing
            End If

            Try
                Select Case dto.ProviderType
                    Case ContentProviderTypes.FromApi
                        Return CreateProviderFromApi(dto)
                    Case ContentProviderTypes.FromWizardField
                        Return CreateProviderFromField(dto)
                    Case ContentProviderTypes.FromDate
                        Return CreateProviderFromDate(dto)
                    Case ContentProviderTypes.FromTwoApiMethods
                        Return CreateProviderFromTwoApiMethods(dto)
                    Case ContentProviderTypes.FromWizardFieldHierarchicalPair
                        Return CreateProviderFromHierarchicalPairField(dto)
                    Case ContentProviderTypes.FromCvPartner
                        Return CreateProviderFromCvPartner(dto)
                    Case ContentProviderTypes.FromPresentation
                        Return New ProviderFromPresentation()
                    Case ContentProviderTypes.FromConfigList
                        Return CreateProviderFromConfigList(dto)
                    Case ContentProviderTypes.FromCsvFile
                        Return CreateProviderFromCsvFile(dto)
                    Case ContentProviderTypes.Empty
                        Return New EmptyContentProvider()
                    Case Else
                        Throw New TemplateWizardException($"Template Wizard: unknown Provider Type: {dto.ProviderType}")
                End Select
            Catch e As TemplateWizardException
                Log.Error(e.Message)
                Return New EmptyContentProvider()
            End Try
        End Function

        ''' <summary>
        ''' Parameters are positional: 0 language field id, 1 owner field id, and, only when all
        ''' five are present, 2 sector/service field id, 3 sector field id, 4 service field id.
        ''' </summary>
        Private Function CreateProviderFromCvPartner(dto As ContentProviderDTO) As ProviderFromCvPartner
            ThrowIfInvalidNumberOfParameters(dto)

            Dim languageFieldId As String = dto.Parameters(0)
            Dim ownerFieldId As String = dto.Parameters(1)
            Dim sectorServiceFieldId As String = String.Empty

            Dim sectorAndServiceNamesProvider As SectorAndServiceNamesProvider = Nothing
            ' The sector and service part is built only with five parameters; with three or four
            ' the count check passes, positions 2 and 3 are not read, and the provider gets an
            ' empty sectorServiceFieldId and a Nothing names provider.
            If Not dto.Parameters.Count < 5 Then
                sectorServiceFieldId = dto.Parameters(2)
                Dim sectorFieldId As String = dto.Parameters(3)
                Dim serviceFieldId As String = dto.Parameters(4)

                ' Each of the two fields is looked up twice, once for the main name and once for
                ' the sub name, always with its filter applied; GetWizardField throws if either id
                ' is unknown.
                Dim sectorMainNameProvider = New ProviderFromHierarchicalPairField(GetWizardField(sectorFieldId), HierarchicalPairItemSelection.TakeMainName, WizardFieldFilterApplication.ApplyFilter)
                Dim sectorSubNameProvider = New ProviderFromHierarchicalPairField(GetWizardField(sectorFieldId), HierarchicalPairItemSelection.TakeSubName, WizardFieldFilterApplication.ApplyFilter)
                Dim serviceMainNameProvider = New ProviderFromHierarchicalPairField(GetWizardField(serviceFieldId), HierarchicalPairItemSelection.TakeMainName, WizardFieldFilterApplication.ApplyFilter)
                Dim serviceSubNameProvider = New ProviderFromHierarchicalPairField(GetWizardField(serviceFieldId), HierarchicalPairItemSelection.TakeSubName, WizardFieldFilterApplication.ApplyFilter)
                sectorAndServiceNamesProvider = New SectorAndServiceNamesProvider(sectorMainNameProvider, sectorSubNameProvider, serviceMainNameProvider, serviceSubNameProvider)
            End If

            Return New ProviderFromCvPartner(languageFieldId, ownerFieldId, _cvPartnerService, sectorServiceFieldId, sectorAndServiceNamesProvider)
        End Function

        ''' <summary>
        ''' Only FromApi, FromCvPartner and FromCsvFile are accepted as clone sources; any other
        ''' type is logged and answered with an EmptyContentProvider, returned here as an
        ''' IClonesProvider.
        ''' </summary>
        Public Function BuildClonesProvider(dto As ContentProviderDTO) As IClonesProvider Implements IContentProviderFactory.BuildClonesProvider
            If dto Is Nothing Then
                Return Nothing
            End If

            Dim supportedProviderTypes = {ContentProviderTypes.FromApi, ContentProviderTypes.FromCvPartner, ContentProviderTypes.FromCsvFile}

            If Not supportedProviderTypes.Contains(dto.ProviderType) Then
                Log.Error($"Template Wizard: clones provider must be of one of the following types: {String.Join(", ", supportedProviderTypes)}")
                Return New EmptyContentProvider()
            End If

            ' Goes through Build so the same parameter checks and error handling apply; on a
            ' configuration error the result is the EmptyContentProvider that Build returns.
            Return CType(Build(dto), IClonesProvider)
        End Function

        ''' <summary>
        ''' Parameters: 0 API id, 1 method route, optional 2 folder field id; without the third
        ''' parameter the folder id stays an empty string.
        ''' </summary>
        Private Function CreateProviderFromApi(dto As ContentProviderDTO) As ProviderFromApi
            ThrowIfInvalidNumberOfParameters(dto)

            Dim apiId As String = dto.Parameters(0)
            Dim apiMethodRoute As String = dto.Parameters(1)
            Dim folderFieldId As String = String.Empty
            If Not dto.Parameters.Count < 3 Then
                folderFieldId = dto.Parameters(2)
            End If

            ' GetAPIMethod throws TemplateWizardException if either the API id or the route is
            ' unknown.
            Return New ProviderFromApi(GetAPIMethod(apiId, apiMethodRoute), folderFieldId)
        End Function

        Private Function CreateProviderFromField(dto As ContentProviderDTO) As ProviderFromField
            ThrowIfInvalidNumberOfParameters(dto)

            Dim wizardFieldId As String = dto.Parameters(0)

            ' This type has no optional filter parameter, so field values are always filtered.
            Return New ProviderFromField(GetWizardField(wizardFieldId), WizardFieldFilterApplication.ApplyFilter)
        End Function

        Private Function CreateProviderFromDate(dto As ContentProviderDTO) As ProviderFromDate
            ThrowIfInvalidNumberOfParameters(dto)

            ' Start and end years are passed on as the raw strings from configuration; nothing is
            ' parsed here.
            Dim startYear As String = dto.Parameters(0)
            Dim endYear As String = dto.Parameters(1)

            Return New ProviderFromDate(startYear, endYear)
        End Function

        ''' <summary>
        ''' Six mandatory positional parameters: API id, user route, project route, user parameter
        ''' name, project parameter name, folder field id. Both routes are looked up on the same
        ''' API.
        ''' </summary>
        Private Function CreateProviderFromTwoApiMethods(dto As ContentProviderDTO) As ProviderFromTwoApiMethods
            ThrowIfInvalidNumberOfParameters(dto)

            Dim apiId As String = dto.Parameters(0)
            Dim apiMethodUserRoute As String = dto.Parameters(1)
            Dim apiMethodProjectRoute As String = dto.Parameters(2)
            Dim apiMethodUserParameterName As String = dto.Parameters(3)
            Dim apiMethodProjectParameterName As String = dto.Parameters(4)
            Dim folderFieldId As String = dto.Parameters(5)

            Dim apiMethodUser = GetAPIMethod(apiId, apiMethodUserRoute)
            Dim apiMethodProject = GetAPIMethod(apiId, apiMethodProjectRoute)
            Return New ProviderFromTwoApiMethods(apiMethodUser, apiMethodProject, apiMethodUserParameterName, apiMethodProjectParameterName, folderFieldId)
        End Function

        ''' <summary>
        ''' Parameter 1 names a HierarchicalPairItemSelection member such as TakeMainName or
        ''' TakeSubName; optional parameter 2 names a WizardFieldFilterApplication member.
        ''' </summary>
        Private Function CreateProviderFromHierarchicalPairField(dto As ContentProviderDTO) As ProviderFromHierarchicalPairField
            ThrowIfInvalidNumberOfParameters(dto)

            Dim wizardFieldId As String = dto.Parameters(0)
            Dim selectedItem As String = dto.Parameters(1)

            Dim itemSelection As HierarchicalPairItemSelection
            ' A name that does not parse is only logged; creation continues with whatever
            ' itemSelection holds after TryParse.
            If Not [Enum].TryParse(selectedItem, itemSelection) Then
                Log.Error($"Template Wizard: invalid hierarchicalPair item selection {selectedItem} in configuration file")
            End If
            ' The optional filter sits right after the mandatory parameters, so its index is the
            ' mandatory count, 2, read from the shared table.
            Dim providerApplyFilter = GetFilterIfAny(dto, GetNumberOfMandatoryParameters(ContentProviderTypes.FromWizardFieldHierarchicalPair))

            Return New ProviderFromHierarchicalPairField(GetWizardField(wizardFieldId), itemSelection, providerApplyFilter)
        End Function

        Private Function CreateProviderFromConfigList(dto As ContentProviderDTO) As ProviderFromConfigList
            ThrowIfInvalidNumberOfParameters(dto)

            Dim configListId As String = dto.Parameters(0)

            Dim wizardListItems As List(Of WizardListItem)
            ' Unlike unknown field or API ids, an unknown list id does not raise: it is logged and
            ' the provider gets an empty list.
            If _configListsPerId.ContainsKey(configListId) Then
                wizardListItems = _configListsPerId(configListId)
            Else
                Log.Error($"Template Wizard: unknown configList {configListId} in configuration file")
                wizardListItems = New List(Of WizardListItem)
            End If

            Return New ProviderFromConfigList(wizardListItems)
        End Function

        ''' <summary>
        ''' Positions: 0 key column, 1 CSV file name, 2 value column, 3 user LDAP id column,
        ''' optional 4 filter column, which is empty when absent.
        ''' </summary>
        Private Function CreateProviderFromCsvFile(dto As ContentProviderDTO) As ProviderFromCsvFile
            ThrowIfInvalidNumberOfParameters(dto)

            Dim keyColumnName As String = dto.Parameters(0)
            Dim csvFileName As String = dto.Parameters(1)
            Dim valueColumnName As String = dto.Parameters(2)
            Dim userLdapIdColumnName As String = dto.Parameters(3)
            Dim filterColumnName As String = String.Empty
            If Not dto.Parameters.Count < 5 Then
                filterColumnName = dto.Parameters(4)
            End If

            ' A new reader is created for each provider built, using the file name as written in
            ' configuration.
            Dim csvFileReader = New CsvFileReader(csvFileName)
            Return New ProviderFromCsvFile(csvFileReader, keyColumnName, valueColumnName, userLdapIdColumnName, filterColumnName)
        End Function

        ''' <summary>
        ''' Defaults to ApplyFilter when the DTO has nothing beyond its mandatory parameters.
        ''' Example: for a hierarchical pair with parameters (field, TakeSubName, X), the count 3
        ''' exceeds 2, so parameter 2, "X", is parsed, and a failure is logged rather than thrown.
        ''' </summary>
        Private Shared Function GetFilterIfAny(dto As ContentProviderDTO, numberOfMandatoryParameters As Integer) As WizardFieldFilterApplication
            Dim providerApplyFilter = WizardFieldFilterApplication.ApplyFilter
            If dto.Parameters.Count > numberOfMandatoryParameters Then
                Dim selectedItem = dto.Parameters(numberOfMandatoryParameters)
                If Not [Enum].TryParse(selectedItem, providerApplyFilter) Then
                    Log.Error($"Template Wizard: invalid {dto.ProviderType} item filter application {selectedItem} in configuration file")
                End If
            End If

            Return providerApplyFilter
        End Function

        ''' <summary>
        ''' Unknown ids raise TemplateWizardException, which Build turns into an empty provider.
        ''' </summary>
        Private Function GetWizardField(wizardFieldId As String) As IUserInput
            If Not _wizardFieldsPerId.ContainsKey(wizardFieldId) Then
                Throw New TemplateWizardException($"Template Wizard: unknown wizard field {wizardFieldId} in configuration file")
            End If

            Return _wizardFieldsPerId(wizardFieldId)
        End Function

        ''' <summary>
        ''' Two-level lookup: first the API by id, then its method by route; each missing level
        ''' raises its own TemplateWizardException naming what was not found.
        ''' </summary>
        Private Function GetAPIMethod(apiId As String, apiMethodRoute As String) As Methods.IApiMethod
            If Not _apisPerId.ContainsKey(apiId) Then
                Throw New TemplateWizardException($"Template Wizard: unknown API manager {apiId} in configuration file")
            End If

            Dim api = _apisPerId(apiId)
            If Not api.ApiMethodsPerRoute.ContainsKey(apiMethodRoute) Then
                Throw New TemplateWizardException($"Template Wizard: unknown {apiId} API method {apiMethodRoute} in configuration file")
            End If

            Return api.ApiMethodsPerRoute(apiMethodRoute)
        End Function

        ''' <summary>
        ''' Checks that mandatory &lt;= count &lt;= mandatory + optional. Example: FromApi (2, 1)
        ''' fails with 1 parameter (1 &lt; 2) and with 4 (4 &gt; 3), and passes with 2 or 3. Runs
        ''' before any positional read, so the Create methods can index mandatory positions without
        ''' going out of range.
        ''' </summary>
        Private Shared Sub ThrowIfInvalidNumberOfParameters(dto As ContentProviderDTO)
            Dim numberOfMandatoryParameters As Integer = GetNumberOfMandatoryParameters(dto.ProviderType)
            Dim numberOfOptionalParameters As Integer = GetNumberOfOptionalParameters(dto.ProviderType)
            If dto.Parameters.Count < numberOfMandatoryParameters OrElse dto.Parameters.Count > numberOfMandatoryParameters + numberOfOptionalParameters Then
                Dim providerTypeAsString As String = dto.ProviderType.ToString()
                Throw New TemplateWizardException($"Wrong number of parameters for content provider of type {providerTypeAsString}, expected number is: {numberOfMandatoryParameters} (and {numberOfOptionalParameters} optional parameters)")
            End If
        End Sub

        ''' <summary>
        ''' Friend so other code in the assembly reads the same table; throws KeyNotFoundException
        ''' for a type absent from it.
        ''' </summary>
        Friend Shared Function GetNumberOfMandatoryParameters(contentProviderType As ContentProviderTypes) As Integer
            Return ParametersCountByContentProviderType(contentProviderType).MandatoryCount
        End Function

        ''' <summary>
        ''' Same lookup as above, returning the optional count that bounds the accepted parameter
        ''' range.
        ''' </summary>
        Friend Shared Function GetNumberOfOptionalParameters(contentProviderType As ContentProviderTypes) As Integer
            Return ParametersCountByContentProviderType(contentProviderType).OptionalCount
        End Function

    End Class

End Namespace
