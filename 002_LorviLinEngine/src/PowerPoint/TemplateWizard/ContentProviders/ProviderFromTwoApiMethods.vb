' Builds a two-level list of choices from two API methods. The main method is refreshed first.
' Then, for each main item, the sub method is queried with that item's key under MainKey. Each
' main item yields one entry of its own plus one entry per sub item. The result is cached and
' handed out by GetWizardFieldItems, which stays empty until UpdateWizardFieldItemsAsync has
' completed. Both methods must be ApiMethodItemsList instances, or the casts throw.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.Methods
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Engine.PowerPoint.TemplateWizard.UI.ViewModel
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields

Namespace PowerPoint.TemplateWizard.ContentProviders
    Public Class ProviderFromTwoApiMethods
        Implements IContentProvider

        ''' <summary>
        ''' Parameter name under which a main item's key is sent to the sub method.
        ''' </summary>
        Public ReadOnly Property MainKey As String
        Public ReadOnly Property SubKey As String
        Public ReadOnly Property SubOrElseMainKey As String
        Friend ReadOnly Property MainApiMethod As IApiMethod
        Friend ReadOnly Property SubApiMethod As IApiMethod

        ''' <summary>
        ''' The same list instance is cleared and refilled on each update, and it is returned
        ''' directly to callers.
        ''' </summary>
        Private ReadOnly _hierarchicalPairs As List(Of WizardListItem)

        Public Sub New(mainApiMethod As IApiMethod, subApiMethod As IApiMethod, mainKey As String, subKey As String, subOrElseMainKey As String)
            Me.MainKey = mainKey
            Me.SubKey = subKey
            Me.SubOrElseMainKey = subOrElseMainKey
            Me.MainApiMethod = mainApiMethod
            Me.SubApiMethod = subApiMethod
            _hierarchicalPairs = New List(Of WizardListItem)
        End Sub

        Public Function GetWizardFieldItems() As List(Of WizardListItem) Implements IContentProvider.GetWizardFieldItems
            Return _hierarchicalPairs
        End Function

        Public Function GetInputValuesAsync(parametersValuesByName As Dictionary(Of String, String), inputId As String, members As List(Of String)) As Task(Of InputValues) Implements IContentProvider.GetInputValuesAsync
            ' This provider supplies choices only, never input values.
            Return Task.FromResult(New InputValues())
        End Function

        Public Overrides Function ToString() As String
            Return MainApiMethod.ToString() & " and/or " & SubApiMethod.ToString()
        End Function

        Public Async Function UpdateWizardFieldItemsAsync(parametersValuesByName As Dictionary(Of String, String)) As Task Implements IContentProvider.UpdateWizardFieldItemsAsync
            ' The main method receives the caller's parameters; its refreshed items are read right
            ' after.
            Await MainApiMethod.UpdateContentAsync(parametersValuesByName, Nothing)
            Dim mainItems As List(Of WizardListItem) = DirectCast(MainApiMethod, ApiMethodItemsList).WizardFieldListItems
            ' Clearing first keeps repeated updates from piling up entries.
            _hierarchicalPairs.Clear()
            ' Select is lazy; the sub queries start when WhenAll enumerates them and run
            ' concurrently.
            Dim fillTasks As IEnumerable(Of Task) = mainItems.Select(Of Task)(AddressOf FillHierarchicalPairsAsync)
            Await Task.WhenAll(fillTasks)
            ' Sorting makes the final order independent of which sub query finished first.
            _hierarchicalPairs.Sort()
        End Function

        Private Async Function FillHierarchicalPairsAsync(mainItem As WizardListItem) As Task
            ' The sub query gets only the main key, not the caller's other parameters.
            Dim parameters As New Dictionary(Of String, String) From {{MainKey, mainItem.KeyString}}
            Dim subItemsList As ApiMethodItemsList = DirectCast(SubApiMethod, ApiMethodItemsList)
            Dim subItems As IEnumerable(Of WizardListItem) = Await subItemsList.GetWizardListItemsAsync(parameters, Nothing)
            ' Main item "A" with sub items "x" and "y" gives three entries: (A, none), (A, x), (A,
            ' y).
            _hierarchicalPairs.Add(New HierarchicalPair(mainItem.DisplayName, mainItem.KeyString, Nothing, Nothing))
            subItems.ToList().ForEach(Sub(subItem) _hierarchicalPairs.Add(New HierarchicalPair(mainItem.DisplayName, mainItem.KeyString, subItem.DisplayName, subItem.KeyString)))
        End Function
    End Class

End Namespace
