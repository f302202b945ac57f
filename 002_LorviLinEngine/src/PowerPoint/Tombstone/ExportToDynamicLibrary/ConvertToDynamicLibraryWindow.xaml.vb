' Builds a WPF window that turns the tombstones read from a SQLite content provider into a dynamic
' library in a chosen folder. The constructor splits the incoming fields into TextFields and the
' export set in _fields, then binds the window to itself. SelectedField, the two offsets and
' DestinationFolder are read only when Convert is clicked. ConvertDatabaseToDynamicLibrary then
' fetches the tombstones, hands them with those values to Converter and reports the outcome
' through ErrorViewModel. The Convert button stays disabled and the spinner visible until that run
' ends, whether it succeeds or fails.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.ContentRepository.Tombstone.Connectors
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Error

Namespace PowerPoint.Tombstone.ExportToDynamicLibrary
Partial Public Class ConvertToDynamicLibraryWindow
    Inherits WpfWindow
    Implements INotifyPropertyChanged

    Private Shared ReadOnly SupportedTypesForImageName As FieldType() = {FieldType.Text, FieldType.ConstrainedText, FieldType.Double}

    ''' <summary>
    ''' Matches any run of characters other than digits and dots, so typed text such as "-" or "a"
    ''' is caught while "5" or "." is not.
    ''' </summary>
    Private Shared ReadOnly NonNumberValue As New Regex("[^0-9.]+", RegexOptions.Compiled)

    ''' <summary>
    ''' Fields with these exact names are left out of _fields, so Converter never receives them.
    ''' </summary>
    Private Shared ReadOnly SkippedColumns As String() = {"Database", "Shape", "ShapePreview"}

    Private ReadOnly _singleFolderBrowser As ISingleFolderBrowser

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property TextFields() As List(Of IField)

    Public Property SelectedField() As IField

    Public Property TopOffset() As String

    Public Property BottomOffset() As String

    Public Property DestinationFolder() As String

    Public ReadOnly Property ErrorViewModel As New Tools.UI.WPF.MessageAreaViewModel

    Public ReadOnly Property Browse() As ICommand = New ActionCommand(Sub(obj)
                                                                           ' The current DestinationFolder is cleaned and
                                                                           ' passed as the browser's starting path. A Nothing
                                                                           ' result leaves the folder unchanged.
                                                                           Dim folderName = _singleFolderBrowser.BrowseSinglePath(CommonTools.GetCleanFolderName(DestinationFolder))
                                                                           If folderName IsNot Nothing Then
                                                                               DestinationFolder = folderName
                                                                               ' The auto-properties raise no notification
                                                                               ' themselves, so this event is what makes the bound
                                                                               ' view show the newly chosen folder.
                                                                               RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(DestinationFolder)))
                                                                           End If
                                                                       End Sub, True, "New Dynamic Template browse")

    Private ReadOnly _fields As List(Of IField)

    Private ReadOnly _sqliteProvider As SQLiteContentProviderService

    Public Sub New(fields As IList(Of IField), sqliteProvider As SQLiteContentProviderService, singleFolderBrowser As ISingleFolderBrowser)
        _sqliteProvider = sqliteProvider
        _singleFolderBrowser = singleFolderBrowser

        ' TextFields keeps fields whose type is Text, ConstrainedText or Double, plus any field
        ' named exactly "ID" whatever its type.
        TextFields = fields.Where(Function(field) SupportedTypesForImageName.Contains(field.Type) OrElse field.Name = "ID").ToList
        _fields = fields.Where(Function(f) Not SkippedColumns.Contains(f.Name)).ToList

        ' Setting the DataContext before InitializeComponent means the XAML bindings resolve
        ' against this window's own properties as soon as they are created.
        DataContext = Me

        InitializeComponent()
    End Sub

    Private Sub NumericTextBox_OnPreviewTextInput(sender As Object, e As TextCompositionEventArgs)
        ' Marking the event handled drops the input, so only text made of digits and dots reaches
        ' the numeric box.
        e.Handled = NonNumberValue.IsMatch(e.Text)
    End Sub

    Private Sub Convert_OnClick(sender As Object, e As RoutedEventArgs)
        ' The click handler cannot await, so the task runs unobserved. Its own Try block is what
        ' catches and reports failures.
        ConvertDatabaseToDynamicLibrary().FireAndForget()
    End Sub

    Private Sub NeedHelpHyperlink_OnClick(sender As Object, e As RoutedEventArgs)
        Process.Start("https://docs.example/wiki/Migrate-from-legacy-Tombstones")
    End Sub

    Private Async Function ConvertDatabaseToDynamicLibrary() As Task
        ' Disabling Convert here stops a second click from starting an overlapping conversion. The
        ' Finally block restores it.
        ConvertButton.IsEnabled = False
        Spinner.Visibility = Visibility.Visible

        Try
            Log.Info("Extract tombstones...")
            ' The call passes an empty filter list and an empty string, and its full result set is
            ' what gets converted.
            Dim tombstonesResult = Await _sqliteProvider.GetContentResultsAsync(New List(Of IFilter)(), String.Empty)

            Log.Info($"{tombstonesResult.Results.Count} tombstones found in SQLite")

            Dim tombstoneConverter As New Converter(tombstonesResult.Results, _fields, DestinationFolder, SelectedField, TopOffset, BottomOffset, _sqliteProvider, Engine.PowerPoint.Application.ActivePresentation)
            ' The returned flag selects which closing line the success message shows about the
            ' template.
            Dim hasTemplateBase As Boolean = Await tombstoneConverter.RunAsync

            Dim additionalInfo = If(hasTemplateBase,
                       "Templates\Template.bin contains a template base THAT REQUIRES ADJUSTMENTS (the prepared template is available in the active presentation)",
                       "You will need to manually create a template in the Templates folder.")

            ErrorViewModel.UpdateMessage(
                $"{tombstonesResult.Results.Count} tombstones have been exported to a dynamic library. You will find the following items in the library folder:" & vbCrLf & vbCrLf &
                $"    - Data.csv file with converted tombstones" & vbCrLf &
                $"    - Schema.csv file with the tombstone fields. An additional field has been added for each image extracted from the tombstones." & vbCrLf &
                $"    - Images folder contains the exported images" & vbCrLf &
                $"    - {additionalInfo}", Tools.UI.WPF.MessageType.Success)

            ' Failed image extractions do not fail the run. They are listed, joined by ", ", in a
            ' separate notification after the success message.
            If tombstoneConverter.FailedImageExtractions.Any Then
                ErrorNotifier.Notify($"Images could not be extracted for the following TS: {String.Join(", ", tombstoneConverter.FailedImageExtractions)}.{vbCrLf}You can try re-migrating the database or export the images manually.")
            End If

            DestinationFolder.ToStructuredPath.ShowInExplorer(True)
        Catch ex As Exception
            ' Any exception from fetching, converting or opening the folder lands here. It is
            ' logged, and only a short failure message is shown in the window.
            Log.Warning("Failed to export tombstones to a dynamic library", ex)
            ErrorViewModel.UpdateMessage("Failed to export tombstones. More details can be found in the logs.", Tools.UI.WPF.MessageType.Failure)
        Finally
            ConvertButton.IsEnabled = True
            Spinner.Visibility = Visibility.Collapsed
        End Try
    End Function

End Class
End Namespace
