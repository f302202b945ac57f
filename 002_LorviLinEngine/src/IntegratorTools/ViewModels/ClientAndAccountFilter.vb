Namespace IntegratorTools.ViewModels
    ''' <summary>
    ''' The customization list of the account management windows, filtered by the search text.
    ''' WithSearchText returns the same filter, so calls chain before FilterClientAndAccountModels.
    ''' </summary>
    Public Class ClientAndAccountFilter
        Private _searchText As String = ""

        Public Sub New(models As List(Of CustomizationViewModel))
            Me.Models = models
        End Sub

        ''' <summary>Replaced as a whole when the accounts are built again.</summary>
        Public Property Models As List(Of CustomizationViewModel)

        Public Function WithSearchText(searchText As String) As ClientAndAccountFilter
            _searchText = If(searchText, "").Trim()
            Return Me
        End Function

        ''' <summary>
        ''' The models whose label holds the search text, ignoring case; every model when the text
        ''' is empty. A matching account keeps its client in the list, and a matching client keeps
        ''' its accounts, so the list stays grouped by client.
        ''' </summary>
        Public Function FilterClientAndAccountModels() As List(Of CustomizationViewModel)
            If Models Is Nothing Then Return New List(Of CustomizationViewModel)
            If _searchText = "" Then Return Models.ToList()

            Dim matches = Function(model As CustomizationViewModel) model.Label IsNot Nothing AndAlso
                                      model.Label.IndexOf(_searchText, StringComparison.OrdinalIgnoreCase) >= 0
            Dim clientIds = New HashSet(Of Integer)(Models.Where(matches).Select(Function(model) model.Key.Item1))
            Dim matchingClients = New HashSet(Of Integer)(Models.Where(Function(model) Not model.IsAccount AndAlso matches(model)).Select(Function(model) model.Key.Item1))
            Return Models.Where(Function(model) matches(model) OrElse
                                               (Not model.IsAccount AndAlso clientIds.Contains(model.Key.Item1)) OrElse
                                               (model.IsAccount AndAlso matchingClients.Contains(model.Key.Item1))).ToList()
        End Function
    End Class
End Namespace
