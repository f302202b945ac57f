' Supplies template wizard content from a CV Partner service: text inputs receive one user's CV
' member values, and clone lists receive one item per user. A clone request splits a
' semicolon-separated list of external ids from the wizard field and pairs each id with a name
' from an optional name field. It then fetches every CV concurrently and drops empty responses.
' The language comes from a separate wizard field and is converted by the service before CVs are
' fetched. This provider supplies no fixed list items, and its update step does nothing.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.CvPartner.BRASAFEN.CV
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging

Namespace PowerPoint.TemplateWizard.ContentProviders
    Public Class ProviderFromCvPartner
        Implements IContentProvider
        Implements IClonesProvider

        Private ReadOnly _cvPartnerService As ICvPartnerService
        ''' <summary>
        ''' When this is empty, or the field is absent from the wizard values, every user is fetched
        ''' with an empty name.
        ''' </summary>
        Private ReadOnly _fieldIdForName As String
        Private ReadOnly _sectorAndServiceProvider As SectorAndServiceNamesProvider

        ''' <summary>
        ''' Key of the wizard value holding the user external id; for clones it holds several ids
        ''' separated by semicolons.
        ''' </summary>
        Friend ReadOnly WizardFieldId As String
        Friend ReadOnly LanguageFieldId As String
        Public ReadOnly Property LineBreaksAlreadyFormatted As Boolean = True Implements IClonesProvider.LineBreaksAlreadyFormatted

        Public Sub New(wizardFieldId As String, languageFieldId As String, cvPartnerService As ICvPartnerService, Optional fieldIdForName As String = "", Optional sectorAndServiceProvider As SectorAndServiceNamesProvider = Nothing)
            Me.WizardFieldId = wizardFieldId
            Me.LanguageFieldId = languageFieldId
            Me._cvPartnerService = cvPartnerService
            Me._fieldIdForName = fieldIdForName
            Me._sectorAndServiceProvider = sectorAndServiceProvider
        End Sub

        ''' <summary>
        ''' Returns Nothing, so this provider offers no fixed list of wizard items.
        ''' </summary>
        Public Function GetWizardFieldItems() As List(Of WizardListItem) Implements IContentProvider.GetWizardFieldItems
            Return Nothing
        End Function

        Public Function UpdateWizardFieldItemsAsync(parametersValuesByName As Dictionary(Of String, String)) As Task Implements IContentProvider.UpdateWizardFieldItemsAsync
            ' Returns an already completed task because there is nothing to refresh.
            Return Task.FromResult(Of Object)(Nothing)
        End Function

        ''' <summary>
        ''' Members are looked up in lowercase but stored under their configured case; for example,
        ''' inputId "bio" and member "Title" reads key "title" and writes "bio.Title". Missing
        ''' members are logged and skipped, so the result can hold fewer entries than members.
        ''' </summary>
        Private Shared Function GetValuesByName(inputId As String, members As List(Of String), memberNameToValue As Dictionary(Of String, String)) As InputValues
            Dim valuesByName As New InputValues

            'Get the values.
            For Each memberName As String In members
                If Not memberNameToValue.ContainsKey(memberName.ToLower()) Then
                    Log.Error(($"Template Wizard configuration: member {memberName} not defined in cvPartnerService."))
                    Continue For
                End If

                valuesByName($"{inputId}.{memberName}") = memberNameToValue.Item(memberName.ToLower())
            Next

            Return valuesByName
        End Function

        ''' <summary>
        ''' Names are paired with ids by position only when both lists have the same count. For
        ''' example, ids "a;b" with names "Ann;Bob" give a→Ann and b→Bob, while names "Ann" alone
        ''' leave both names empty.
        ''' </summary>
        Private Function GetUserNamesPerExternalId(wizardFieldValuesById As Dictionary(Of String, String), userExternalIds As String()) As Dictionary(Of String, String)
            Dim userNamePerExternalId As Dictionary(Of String, String) = BuildUserNamePerExternalIdDictionnary(userExternalIds)

            If String.IsNullOrEmpty(_fieldIdForName) OrElse Not wizardFieldValuesById.ContainsKey(_fieldIdForName) Then
                Return userNamePerExternalId
            End If

            Dim userNames As String() = wizardFieldValuesById(_fieldIdForName).Split(";"c)

            If userExternalIds.Count <> userNames.Count Then
                Return userNamePerExternalId
            End If

            Return userExternalIds.ToHashSet().Zip(userNames, Function(id, name) New With {id, name}).ToDictionary(Function(x) x.id, Function(x) x.name)
        End Function

        ''' <summary>
        ''' Every id starts with an empty name; a repeated id is logged and keeps its first entry
        ''' instead of throwing on Add.
        ''' </summary>
        Private Shared Function BuildUserNamePerExternalIdDictionnary(userExternalIds As IEnumerable(Of String)) As Dictionary(Of String, String)
            Dim userNamePerExternalId As New Dictionary(Of String, String)

            For Each userExternalId As String In userExternalIds
                If (userNamePerExternalId.ContainsKey(userExternalId)) Then
                    Log.Error($"Template Wizard: The API returns the same CV Partner external id {userExternalId} for two people. Please contact the administrator.")
                Else
                    userNamePerExternalId.Add(userExternalId, String.Empty)
                End If
            Next

            Return userNamePerExternalId
        End Function

        ''' <summary>
        ''' Get the values for a bloc of text.
        ''' </summary>
        Public Async Function GetInputValuesAsync(parametersValuesByName As Dictionary(Of String, String), inputId As String, members As List(Of String)) As Task(Of Inputs.InputValues) Implements IContentProvider.GetInputValuesAsync

            Try
                ' A missing parameter key throws inside the Try, so it also ends in the logged
                ' empty result below.
                Dim userExternalId As String = parametersValuesByName(WizardFieldId)
                Dim language As String = parametersValuesByName(LanguageFieldId)
                Dim memberNameToValue As Dictionary(Of String, String) = Await _cvPartnerService.GetMemberNameToValueAsync(userExternalId, language)
                Return GetValuesByName(inputId, members, memberNameToValue)

            Catch ex As UnauthorizedAccessException
                ' Authorization failures are rethrown so callers can react, while any other error
                ' is only logged.
                Throw
            Catch ex As Exception
                Log.Error($"Template Wizard: a problem occurred while trying to get value for text part {inputId} from CvPartner.")
            End Try

            ' Reached only after a logged failure, so callers get an empty InputValues rather than
            ' an exception.
            Return New InputValues

        End Function

        Public Async Function GetClonesAsync(wizardFieldValuesById As Dictionary(Of String, String)) As Task(Of List(Of ItemMembersValueByName)) Implements IClonesProvider.GetClonesAsync
            ' The indexer throws if the field is absent; an empty value yields no clones.
            Dim userExternalIds As String = wizardFieldValuesById(WizardFieldId)
            If String.IsNullOrEmpty(userExternalIds) Then
                Return New List(Of ItemMembersValueByName)
            End If
            Dim userExternalIdsList As String() = userExternalIds.Split(";"c)

            Dim language As String = wizardFieldValuesById(LanguageFieldId)
            ' Stays Nothing when no sector provider was given.
            Dim cvFilterData As CvFilterData = _sectorAndServiceProvider?.GetCvFilterData()

            Dim language2 As String = _cvPartnerService.GetCVPartnerLanguage(language)

            Dim userNameParById As Dictionary(Of String, String) = GetUserNamesPerExternalId(wizardFieldValuesById, userExternalIdsList)

            ' All fetches start before any await, so they run concurrently; each id has a name
            ' entry because the dictionary was built from this same list.
            Dim allUsersCvsDetails = userExternalIdsList.Select(Function(id) _cvPartnerService.GetUserCvAsync(id, userNameParById(id), language2, cvFilterData)).ToArray()
            Await Task.WhenAll(allUsersCvsDetails)

            ' Results keep the order of the ids, minus Nothing responses; if any fetch faults,
            ' WhenAll above has already thrown.
            Dim result As List(Of ItemMembersValueByName) = allUsersCvsDetails.Select(Function(t) t.Result).Where(Function(apiResponse) apiResponse IsNot Nothing).ToList

            Return result
        End Function

    End Class
End Namespace
