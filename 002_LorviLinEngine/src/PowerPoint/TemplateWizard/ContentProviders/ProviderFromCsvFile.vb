' Reads a CSV file as rows, each a map from column name to value, and uses them in three ways.
' UpdateWizardFieldItemsAsync rebuilds the choices for a wizard field, sorted by the display
' column. GetInputValuesAsync finds the row whose key column equals the field's selected value.
' GetClonesAsync returns the rows whose keys were selected. Each of these calls reads the file
' again through the FileProxy. GetWizardFieldItems stays empty until an update has run.
Imports System.Threading.Tasks
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs

Namespace PowerPoint.TemplateWizard.ContentProviders
Public Class ProviderFromCsvFile
    Implements IContentProvider
    Implements IClonesProvider

    Private ReadOnly _keyMember As String
    Private ReadOnly _displayMember As String
    Private ReadOnly _wizardField As String
    ''' <summary>
    ''' The same list instance is cleared and refilled on each update, so references handed out
    ''' earlier see the new contents.
    ''' </summary>
    Private ReadOnly _wizardListItems As List(Of WizardListItem)
    Private ReadOnly _csvFileReader As ICsvFileReader
    Private ReadOnly _filePath As String
    Private ReadOnly _fileProxy As FileProxy

    Public Sub New(csvFileReader As ICsvFileReader, filePath As String, keyMember As String, displayMember As String, wizardField As String)
        _keyMember = keyMember
        _displayMember = displayMember
        _wizardField = wizardField
        _wizardListItems = New List(Of WizardListItem)
        _csvFileReader = csvFileReader
        _filePath = filePath
        _fileProxy = New FileProxy(filePath)
    End Sub

    Public Function GetWizardFieldItems() As List(Of WizardListItem) Implements IContentProvider.GetWizardFieldItems
        Return _wizardListItems
    End Function

    Private Sub ThrowIfWizardFieldNotInKeys(wizardFieldValuesById As Dictionary(Of String, String))
        If Not wizardFieldValuesById.ContainsKey(_wizardField) Then
            Throw New TemplateWizardException($"Wizard field {_wizardField} does not exist. Please check the configuration file.")
        End If
    End Sub

    Private Sub ThrowIfItemsDoNotContainMember(items As List(Of ItemMembersValueByName), member As String)
        ' One row without the column is enough to fail the check. An empty row list never throws
        ' here.
        If items.Any(Function(item) Not item.ContainsKey(member)) Then
            Throw New TemplateWizardException($"CSV file {_filePath} does not contain column named {member}")
        End If
    End Sub

    Public Async Function GetInputValuesAsync(parametersValuesByName As Dictionary(Of String, String), inputId As String, members As List(Of String)) As Task(Of InputValues) Implements IContentProvider.GetInputValuesAsync

        ' Checked first, so a missing key raises a configuration error instead of a
        ' KeyNotFoundException at the lookup below.
        ThrowIfWizardFieldNotInKeys(parametersValuesByName)

        Dim wizardFieldValue As String = parametersValuesByName(_wizardField)
        If String.IsNullOrEmpty(wizardFieldValue) Then
            Throw New TemplateWizardUserException($"Wizard field {_wizardField} has no value. User should enter/select a value.")
        End If

        Dim listOfPairsFieldValueOnKey As List(Of ItemMembersValueByName) = Await GetValuesFromCsvFileAsync()
        ThrowIfItemsDoNotContainMember(listOfPairsFieldValueOnKey, _keyMember)

        ' If several rows share the key, the first match wins. The selected value is compared
        ' as-is, with no trimming.
        Dim itemMembersValueByName As ItemMembersValueByName = listOfPairsFieldValueOnKey.FirstOrDefault(Function(item) item(_keyMember) = wizardFieldValue)
        If itemMembersValueByName Is Nothing Then
            Throw New TemplateWizardUserException($"Wizard field {_wizardField} selected value does not match with any field {_keyMember} is CSV file {_filePath}.")
        End If

        ' Each column becomes an entry prefixed by inputId. For example, inputId "client" and the
        ' row {Code: "A1", Label: "North"} give "client.Code"="A1" and "client.Label"="North".
        Return New InputValues(itemMembersValueByName.ToDictionary(Function(member) $"{inputId}.{member.Key}", Function(member) member.Value))

    End Function

    Public Async Function UpdateWizardFieldItemsAsync(parametersValuesByName As Dictionary(Of String, String)) As Task Implements IContentProvider.UpdateWizardFieldItemsAsync

        ' The list is cleared before reading, so if reading or validation throws, it is left empty
        ' instead of holding stale items.
        _wizardListItems.Clear()

        Dim listOfPairsFieldValueOnKey As List(Of ItemMembersValueByName) = Await GetValuesFromCsvFileAsync()

        ' An empty file is an error here, whereas GetClonesAsync simply returns no rows for it.
        If Not listOfPairsFieldValueOnKey.Any() Then
            Throw New TemplateWizardException($"No valid row found in CSV file {_filePath}")
        End If

        ThrowIfItemsDoNotContainMember(listOfPairsFieldValueOnKey, _keyMember)
        ThrowIfItemsDoNotContainMember(listOfPairsFieldValueOnKey, _displayMember)

        ' Each item keeps its full row as the third argument, and the items are ordered by
        ' DisplayName before being added.
        _wizardListItems.AddRange(listOfPairsFieldValueOnKey.Select(
            Function(item)
                Return New WizardListItem(item(_keyMember), item(_displayMember), item)
            End Function).OrderBy(Function(wli) wli.DisplayName
                                  ))

    End Function

    Public Async Function GetClonesAsync(wizardFieldValuesById As Dictionary(Of String, String)) As Task(Of List(Of ItemMembersValueByName)) Implements IClonesProvider.GetClonesAsync
        Dim selectedItems As List(Of ItemMembersValueByName) = Await GetValuesFromCsvFileAsync()
        ' With no wizard field configured, every row is returned, and the key column is not
        ' checked.
        If String.IsNullOrEmpty(_wizardField) Then
            Return selectedItems
        End If
        ThrowIfItemsDoNotContainMember(selectedItems, _keyMember)
        ThrowIfWizardFieldNotInKeys(wizardFieldValuesById)

        Dim wizardFieldValue As String = wizardFieldValuesById(_wizardField)
        ' An empty selection yields no clones instead of an error, unlike GetInputValuesAsync.
        If String.IsNullOrEmpty(wizardFieldValue) Then
            Return New List(Of ItemMembersValueByName)
        End If

        ' Several keys arrive joined by semicolons, so "A1;B2" selects the rows keyed A1 or B2.
        ' Parts are not trimmed, so "A1; B2" would look for " B2".
        Dim selectedKeys As String() = wizardFieldValue.Split(";"c)
        Return selectedItems.Where(Function(item) selectedKeys.Contains(item(_keyMember))).ToList()

    End Function

    ''' <summary>
    ''' Any failure while fetching or parsing is rethrown as TemplateWizardException with the path
    ''' and the original message. The original exception is not attached as the inner exception.
    ''' </summary>
    Private Async Function GetValuesFromCsvFileAsync() As Task(Of List(Of ItemMembersValueByName))
        Log.Info($"Reading CSV file {_filePath}")
        Try
            Dim localFile As IO.FileInfo = Await _fileProxy.GetLocalFileAsync()
            Return _csvFileReader.GetValuesFromCsvFile(localFile.FullName)
        Catch ex As Exception
            Throw New TemplateWizardException($"Failed to read CSV file {_filePath}: {ex.Message}")
        End Try

    End Function

    Public ReadOnly Property LineBreaksAlreadyFormatted As Boolean = False Implements IClonesProvider.LineBreaksAlreadyFormatted

End Class
End Namespace
