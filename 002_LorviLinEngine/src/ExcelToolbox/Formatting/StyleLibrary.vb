' Keeps the Excel table styles (themes) as a shared singleton: a dictionary of TableStyle keyed by
' name, plus a separate list of names that sets display order. GetInstance loads the library
' through StyleLibraryPersistence. If the stored files are missing, it asks the user and rebuilds
' the library from the .xlsm files in the table styles folder, which needs exactly one running
' Excel. The active style is chosen by a name kept in user settings, with the first entry as the
' fallback. Edits such as rename, delete, duplicate and reorder save the library and raise events
' for listeners.
Imports System.Drawing
Imports System.IO
Imports System.Runtime.CompilerServices
Imports LorviLin.Common
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Config
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Processes
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.Excel.MiseEnPage.DTO
Imports LorviLin.Engine.Excel.MiseEnPage.ThemeManager
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Stats.Tracking

Namespace ExcelToolbox.Formatting

    ''' <summary>
    ''' Fields marked NonSerialized are left out of serialization: the services, the ordering cache,
    ''' the UI lists and the events. The dictionary, the active-style field and the corruption flag
    ''' are included.
    ''' </summary>
    <Serializable>
    <SerializedIn("StyleLibraryPersistence", Method.Load, "")>
    Public Class StyleLibrary
        Implements IStyleLibrary

        ''' <summary>
        ''' True from the moment GetInstance builds the default instance until a load or a rebuild
        ''' succeeds.
        ''' </summary>
        Friend ReadOnly Property libCorrupted As Boolean
            Get
                Return _corruptFlag
            End Get
        End Property

        ''' <summary>
        ''' Checked in the Finally of ExtractFromFolders, which throws while it is still set.
        ''' </summary>
        Private _corruptFlag As Boolean = False

#Region "Get Instance"
        ''' <summary>
        ''' Keys must match each TableStyle's Name. SetLibrary, UpdateThemeIndex and
        ''' AddToStyleLibrary keep them in step.
        ''' </summary>
        Private Property Library As Dictionary(Of String, TableStyle)
            Get
                Return _library
            End Get
            Set(value As Dictionary(Of String, TableStyle))
                _library = value
            End Set
        End Property

        Private _library As Dictionary(Of String, TableStyle)

        ''' <summary>
        ''' Display order of theme names. It can differ from dictionary order once ShiftThemeOnce
        ''' runs.
        ''' </summary>
        <NonSerialized> Private _orderedNames As List(Of String)

        ''' <summary>
        ''' Built lazily from the dictionary keys, so _library must be set before the first read, or
        ''' the read fails.
        ''' </summary>
        Friend ReadOnly Property OrderedNames As List(Of String)
            Get
                If _orderedNames Is Nothing Then
                    _orderedNames = _library.Keys.ToList
                End If
                Return _orderedNames
            End Get
        End Property

        ''' <summary>
        ''' Builds a new list on every read by looking up each ordered name. A name in the order
        ''' list that has no dictionary key throws KeyNotFoundException.
        ''' </summary>
        Public ReadOnly Property Themes As IList(Of TableStyle) Implements IStyleLibrary.Themes
            Get
                Return OrderedNames.Select(Function(n) Library(n)).ToList
            End Get
        End Property

        Private Shared WithEvents _instance As StyleLibrary

        ''' <summary>
        ''' On the first call, a default-wired instance is created and marked corrupted. Loading
        ''' then replaces it, or the user is asked to rebuild. Later calls return the cached
        ''' instance, prompting again only when signalCorruption is True and the flag is still set.
        ''' </summary>
        Public Shared Function GetInstance(Optional ByVal signalCorruption As Boolean = True) As StyleLibrary
            If _instance Is Nothing Then
                ' Default Instance Construction
                _instance = CreateDefaultInstance()
                ' Starts corrupted, so any path that does not reach a successful load leaves the
                ' flag set.
                _instance._corruptFlag = True

                ' Loading instance from binary storage
                If File.Exists(StyleLibraryPersistence.BinFileSavePath) OrElse
                    File.Exists(StyleLibraryPersistence.JsonFileSavePath) Then
                    Try
                        ' LoadLibFromStorage assigns a new _instance, so the default instance
                        ' built above is dropped. The flag on the next line is cleared on the
                        ' loaded object.
                        LoadLibFromStorage()
                        _instance._corruptFlag = False
                    Catch ex As ErrorMessageException
                        Throw
                    Catch ex As Exception
                        Log.Fatal("DeserializeSheet Library Object : Failure", ex)
                        Throw New ErrorMessageException(Messages.Instance.Common.LorviLinCustomizationCorrupted, ex)
                    End Try
                Else
                    Log.Error("Excel library storage file is missing")
                    _instance._corruptFlag = True
                End If

                ' If deserialization failed, or binary was not existing,
                ' trigger re-generation of style library
                If _instance.libCorrupted Then
                    ' Reached only when neither storage file exists, since a load failure throws
                    ' before this point.
                    _instance.ExtractFromFoldersWithUserConfirmation()
                End If

            ElseIf signalCorruption AndAlso _instance._corruptFlag Then
                ' Covers an earlier refusal to rebuild: each later call that signals corruption
                ' shows the confirmation again.
                _instance.ExtractFromFoldersWithUserConfirmation()
            End If

            Return _instance
        End Function

        ''' <summary>
        ''' Builds an instance with the default services and fills it through the DTO overload of
        ''' SetLibrary, which makes duplicate names unique.
        ''' </summary>
        Friend Shared Function FromDTO(styleLibraryDTO As StyleLibraryDTO) As StyleLibrary
            Dim styleLibrary As StyleLibrary = CreateDefaultInstance()

            styleLibrary.SetLibrary(styleLibraryDTO.Library)

            Return styleLibrary
        End Function

        Friend Shared Function CreateDefaultInstance() As StyleLibrary
            Dim themeCreationService As ThemeCreationService = BuildThemeCreationService()
            ' The constructor gets its own TableStyleExtractionService, separate from the one held
            ' inside the theme creation service.
            Return New StyleLibrary(
                OfficeAddin.TemplatesAndStylesChange.TemplatesAndStylesChangeHandler.Instance,
                New TableStyleExtractionService(),
                themeCreationService)
        End Function

        Private Shared Function BuildThemeCreationService() As ThemeCreationService
            Dim tableStyleExtractionService = New TableStyleExtractionService()
            Dim templatePath As String = FileSystem.DefaultTemplatePath
            Dim tableStylesStoragePath As String = FileSystem.ExcelTableStylesFolder(True)
            Dim themeCreationService As New ThemeCreationService(tableStyleExtractionService, templatePath, tableStylesStoragePath)
            Return themeCreationService
        End Function

        ''' <summary>
        ''' Does not set _library, so Library stays Nothing until SetLibrary runs or the instance
        ''' comes from storage.
        ''' </summary>
        Friend Sub New(changeHandler As ITemplatesAndStylesChangeHandler, tableStyleExtractionService As TableStyleExtractionService, themeCreationService As ThemeCreationService)
            _changeHandler = changeHandler
            _tableStyleExtractionService = tableStyleExtractionService
            _themeCreationService = themeCreationService
        End Sub

#End Region

#Region "System"

        <NonSerialized> Private _changeHandler As ITemplatesAndStylesChangeHandler

        Public Property TemplatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler Implements IStyleLibrary.TemplatesAndStylesChangeHandler
            Get
                Return _changeHandler
            End Get
            Private Set(value As ITemplatesAndStylesChangeHandler)
                _changeHandler = value
            End Set
        End Property
#End Region

#Region "ThemeCreation"

        <NonSerialized> Private _themeCreationService As ThemeCreationService

        ''' <summary>
        ''' Rebuilds a service that is left out of serialization, for use on an instance that was
        ''' not made through the constructor.
        ''' </summary>
        Public Sub InitializeThemeCreationService()
            _themeCreationService = BuildThemeCreationService()
        End Sub

        <NonSerialized> Private _tableStyleExtractionService As TableStyleExtractionService

        Public Sub InitializeTableStyleExtractionService()
            _tableStyleExtractionService = New TableStyleExtractionService()
        End Sub

        Friend Function GetThemeCreationService() As ThemeCreationService
            Return _themeCreationService
        End Function

#End Region

        Private Shared Sub LoadLibFromStorage()
            Log.Info("Deserializing Style Library Object")
            ' The argument passed to Load is Nothing. The result becomes the shared instance
            ' directly.
            _instance = StyleLibraryPersistence.Load(Nothing)
            ' The change handler is attached again after the load, because that field is left out
            ' of serialization.
            _instance.TemplatesAndStylesChangeHandler = OfficeAddin.TemplatesAndStylesChange.TemplatesAndStylesChangeHandler.Instance

            Log.Info("DeserializeSheet Style Library : success")
            ' Reads ActiveStyle. If the stored style name is missing, that read rewrites the user
            ' setting and raises ActiveStyleChange.
            _instance.UpdateStyleListUIData()
        End Sub

        Public Sub StoreCurrentInstance()
            ' Every edit method calls this right after changing the dictionary or the order, so
            ' storage follows each edit.
            Dim persistenceService As New StyleLibraryPersistence(Me, Nothing)
            persistenceService.Save()
        End Sub

        Private Sub ExtractFromFoldersWithUserConfirmation()
            ' Set before asking, so a refusal returns with the library still marked corrupted.
            ' GetInstance then hands it back in that state.
            _corruptFlag = True
            ' Build library from folder
            If Not UserWantsToRegenerate() Then
                Log.Error("User refused to re-generate the style library")
                Return
            End If
            ExtractFromFolders()
        End Sub

        Private Shared Function UserWantsToRegenerate() As Boolean
            Dim reply As MsgBoxResult = UserDialog.ShowMsgBox(Messages.Instance.Common.ConfirmCustomizationReload,
                                                              MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or
                                                              MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground,
                                                              Messages.Instance.Common.TitleWarning)
            ' Only OK counts as consent. Cancel, or closing the box, declines.
            Return reply = MsgBoxResult.Ok
        End Function

        Private Sub ExtractFromFolders()
            Log.Info("Extract style Lib: start")
            ' Extraction drives Excel, so exactly one add-in Excel process must be running. Two or
            ' more, or none, shows a message and returns before the Try, so nothing is thrown
            ' here.
            Dim excelAppCount As Integer = OfficeProcesses.CountLorviLinAppsStartedFromCurrentInstall(OfficeAppType.Excel)
            If excelAppCount > 1 Then
                ' More than one excel instance, it is not possible to acquire all objects before library creation,
                ' We do not allow to proceed manager creation is such case
                Log.Error("Library generation canceled because several Excel instances were detected")
                UserDialog.ShowMsgBox(Messages.Instance.Excel.SheetLib.SeveralExcelInstanceDetected,
                                                          MsgBoxStyle.Critical Or MsgBoxStyle.Question Or
                                                          MsgBoxStyle.MsgBoxSetForeground,
                                                          Messages.Instance.Common.TitleActionImpossible)
                Return
            ElseIf excelAppCount = 0 Then
                ' No  excel instances found: user should launch excel
                Log.Error("Library generation canceled because no excel instances were detected")
                UserDialog.ShowMsgBox(Messages.Instance.Excel.ExcelMissing,
                                                          MsgBoxStyle.Critical Or MsgBoxStyle.Question Or
                                                          MsgBoxStyle.MsgBoxSetForeground,
                                                          Messages.Instance.Common.TitleActionImpossible)
                Return
            End If

            Dim excelStyleGenerationWaitForm As WaitForm = WaitForm.GetInstance(True, True)
            ' The outer Try/Finally always closes the wait form and restores ScreenUpdating. The
            ' inner Catch turns extraction errors into a message box.
            Try
                Try
                    If ToolsExcel.ApplicationState.ExcelIsInEditMode(Engine.Excel.Application, False) Then
                        Log.Error("Style Library generation canceled because Excel in edition mode")
                        UserDialog.ShowMsgBox(Messages.Instance.Excel.ExcelInEditMode,
                                                                  MsgBoxStyle.Critical Or MsgBoxStyle.Question Or
                                                                  MsgBoxStyle.MsgBoxSetForeground,
                                                                  Messages.Instance.Common.TitleActionImpossible)
                        ' This return runs the Finally. The flag is still set there, so
                        ' StyleLibraryIsCorrupted is thrown.
                        Return
                    End If
                    excelStyleGenerationWaitForm.SetTitle("Excel Table Styles are being re-generated, please wait")
                    excelStyleGenerationWaitForm.showM(1000)

                    ' Translating methods generate interrupting pop-up errors which are absolutely not usable...
                    ' So we disable it and simply define the bool parameter (ScreenUpdate) to True
                    Engine.Excel.Application.ScreenUpdating = True

                    ' A missing install folder is logged and returns. As with edit mode, the
                    ' Finally then throws because the library stays corrupted.
                    If Not Directory.Exists(FileSystem.ExcelTableStylesFolder(True)) Then
                        Log.Fatal("Style Library Extraction Failed: install files missing", New Exception(Messages.Instance.Common.LorviLinCustomizationCorrupted))
                        Return
                    End If

                    ' The image folders are created first, since the clearing methods enumerate
                    ' them and need them to exist.
                    Directory.CreateDirectory(FileSystem.ExcelTableStylesThumbnails)
                    Directory.CreateDirectory(FileSystem.ExcelTableStylesPrintImages)

                    excelStyleGenerationWaitForm.SetLabel("Clearing old styles thumbnails")
                    Log.Info("Extract style Lib: clean thumbnail dir")
                    ' Old thumbnails and print images are removed before the styles are extracted
                    ' again.
                    ClearThumbnails()

                    Log.Info("Extract style Lib: clean smart print images dir")
                    excelStyleGenerationWaitForm.SetLabel("Clearing old print preview images")
                    ClearPrintPreviewImages()

                    ' We put alert on false
                    Dim di_Bool_1 As Boolean = Engine.Excel.Application.DisplayAlerts
                    Engine.Excel.Application.DisplayAlerts = False

                    Dim extractedStyles As List(Of TableStyle)
                    Try
                        Log.Info("Extract style Lib: loop on files found in template dir")
                        extractedStyles = ExtractStyles(FileSystem.ExcelTableStylesFolder(True))
                    Finally
                        ' We put alert on back to True
                        Engine.Excel.Application.DisplayAlerts = di_Bool_1
                    End Try

                    ' Goes through the DTO overload, which renames duplicate names and rebuilds
                    ' the order list.
                    SetLibrary(extractedStyles)
                    ' Selects the first dictionary entry. The setter stores its name in user
                    ' settings and refreshes the UI lists and the default font.
                    ActiveStyle = Library.Values(0)

                    ' Cleared before saving, so the stored copy is not marked corrupted and the
                    ' Finally does not throw.
                    _corruptFlag = False
                    StoreCurrentInstance()
                    Log.Info("Extract style Lib: success")
                Catch ex As Exception
                    ' Any failure is reported here instead of being thrown. The flag stays set,
                    ' though, so the Finally still throws StyleLibraryIsCorrupted.
                    Log.Fatal("Style extraction failed", ex)
                    UserDialog.ShowMsgBox("Style extraction failed with exception: " & ex.Message,
                        MsgBoxStyle.Critical Or MsgBoxStyle.Question Or
                        MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleError)
                End Try
            Finally
                excelStyleGenerationWaitForm.Terminate()
                Engine.Excel.Application.ScreenUpdating = True
                ' Checks the shared instance's flag. When it throws, the event below is not
                ' raised.
                If _instance.libCorrupted Then Throw New ErrorMessageException(Messages.Instance.Excel.StyleLib.StyleLibraryIsCorrupted)
                RaiseEvent ActiveThemeChanged(ActiveStyle.Name)
            End Try
        End Sub

        Friend Shared Sub ClearPrintPreviewImages()
            ' Each entry is deleted on its own. A failed delete is logged and the loop goes on
            ' with the rest.
            For Each f As FileInfo In New DirectoryInfo(FileSystem.ExcelTableStylesPrintImages).EnumerateFileSystemInfos
                Try
                    f.SaferDelete()
                Catch ex As Exception
                    Log.Error("Failed to delete print Image while clearing existing Excel sheet library", ex)
                End Try
            Next
        End Sub

        Friend Shared Sub ClearThumbnails()
            ' Same pattern as ClearPrintPreviewImages, applied to the thumbnail folder.
            For Each f As FileInfo In New DirectoryInfo(FileSystem.ExcelTableStylesThumbnails).EnumerateFileSystemInfos
                Try
                    f.SaferDelete()
                Catch ex As Exception
                    Log.Error("Failed to delete thumbnail while clearing existing Excel sheet library", ex)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Reads one TableStyle from each .xlsm file directly in the folder, not in subfolders. A
        ''' file that yields no style, or a folder with no matches, throws an ErrorMessageException.
        ''' </summary>
        Public Function ExtractStyles(path As String) As List(Of TableStyle)
            Dim directory As DirectoryInfo
            directory = New DirectoryInfo(path)
            Dim styles As New List(Of TableStyle)
            For Each file As FileInfo In directory.EnumerateFiles("*.xlsm")
                Dim style As TableStyle = _tableStyleExtractionService.ExtractTableStyleFromFile(file)

                If style Is Nothing Then
                    Throw New ErrorMessageException(Messages.Instance.Excel.StyleLib.FileUsedForEditionIsNotValid)
                End If
                ' While an equal style is already in the list, " (copy) " is appended to the name.
                ' A second clash therefore gives "X (copy)  (copy) ".
                While styles.Contains(style)
                    style.Name += " (copy) "
                End While
                styles.Add(style)
            Next
            If styles.Count = 0 Then
                Throw New ErrorMessageException("No style template was found in the Excel style lib... Reinstall necessary")
            End If

            Return styles
        End Function

        ''' <summary>
        ''' Three parallel lists with one entry per line style of the active style, at the same
        ''' index.
        ''' </summary>
        <NonSerialized> Public StyleThumbnails As List(Of Bitmap)
        <NonSerialized> Public StyleScreenTips As List(Of String)
        <NonSerialized> Public StyleSuperTips As List(Of String)

        ''' <summary>
        ''' Rebuilds the three lists from the active style's line styles. Pictures are loaded from
        ''' the table styles folder. The lists are replaced first, so a failure part-way leaves them
        ''' holding the entries made before it. Errors are ignored.
        ''' </summary>
        Private Sub UpdateStyleListUIData()
            Try
                Log.Info("Update style interface")
                StyleThumbnails = New List(Of Bitmap)
                StyleScreenTips = New List(Of String)
                StyleSuperTips = New List(Of String)
                Dim bmp As Bitmap
                Dim styleLine As LineStyle
                For i As Integer = 0 To ActiveStyle.LineStyleList.Count - 1
                    styleLine = CType(ActiveStyle.LineStyleList(i), LineStyle)
                    bmp = CreateBitmap(Path.Combine(FileSystem.ExcelTableStylesFolder(True), styleLine.PictureName))
                    StyleThumbnails.Add(bmp)
                    StyleScreenTips.Add(styleLine.Name)
                    StyleSuperTips.Add(styleLine.SuperTip)
                Next
            Catch
                ' ignore
            End Try
        End Sub

        Private Shared Function CreateBitmap(path As String) As Bitmap
            ' Reading the whole file into memory means the bitmap is not tied to the file. The
            ' MemoryStream is left open, as Image.FromStream needs for the image's lifetime.
            Dim imgContainer() As Byte = System.IO.File.ReadAllBytes(path)
            Dim mstream As MemoryStream = New MemoryStream(imgContainer)
            Return CType(System.Drawing.Image.FromStream(mstream), Bitmap)
        End Function

        ''' <summary>
        ''' Shared, so listeners get it from any instance. It is raised by the setter and by the
        ''' getter's fallback.
        ''' </summary>
        <NonSerialized> Public Shared Event ActiveStyleChange(selectedStyleKey As String)

        Private _oActiveStyle As TableStyle

        Public Property ActiveStyle As TableStyle
            Get
                ' With no library, a fresh empty TableStyle is returned and nothing is stored.
                If Library Is Nothing Then
                    Log.Error("No excel theme found")
                    Return New TableStyle
                End If
                If LocalSettings.UserSettings.Instance.ExcelStyleName IsNot Nothing AndAlso
                    Library.ContainsKey(CStr(LocalSettings.UserSettings.Instance.ExcelStyleName)) Then
                    Return Library(CStr(LocalSettings.UserSettings.Instance.ExcelStyleName))
                Else
                    ' Fallback example: the setting says "Blue" and the library holds {A, B}. The
                    ' setting becomes "A", ActiveStyleChange("A") is raised and A is returned. A
                    ' read can therefore change user settings.
                    Log.Error("Failure while retrieving active Excel style from its name. " & LocalSettings.UserSettings.Instance.ExcelStyleName & " is not found in the style list.")
                    LocalSettings.UserSettings.Instance.ExcelStyleName = Library.Values(0).Name
                    RaiseEvent ActiveStyleChange(LocalSettings.UserSettings.Instance.ExcelStyleName)
                    Return Library.Values(0)
                End If
            End Get
            Set(value As TableStyle)
                ' Reference comparison against the resolved current style, which also runs the
                ' getter's fallback.
                If value Is ActiveStyle Then Return

                ' Only the name is stored. Later reads find the style only if the library holds it
                ' under that name.
                LocalSettings.UserSettings.Instance.ExcelStyleName = value.Name
                ' Update Style List UI
                UpdateStyleListUIData()
                TrySwitchDefaultFont()
                RaiseEvent ActiveStyleChange(value.Name)
            End Set
        End Property

        Public Shared Function GetActiveStyle() As TableStyle
            ' Can run the whole GetInstance flow, including the rebuild prompt.
            Return GetInstance().ActiveStyle
        End Function

        Public Shared Sub GetStyleLibraryAndSwitchDefaultFont()
            ' Does nothing when the library cannot be obtained.
            GetStyleLibrary()?.TrySwitchDefaultFont()
        End Sub

        Private Shared Function GetStyleLibrary() As StyleLibrary
            Try
                ' Passes False so a library already known to be corrupted does not prompt again.
                ' The first call still loads and may prompt. ErrorMessageException goes to the
                ' Excel error handler, other errors are swallowed, and both return Nothing.
                Return GetInstance(False)
            Catch ex As ErrorMessageException
                Engine.Excel.HandleException(ex, "getting style library instance", True, Nothing)
            Catch
            End Try
            Return Nothing
        End Function

        Private Sub TrySwitchDefaultFont()
            ' Switch default font of the Workbook
            Try
                With Engine.Excel.Application
                    ' Skips the assignment when Excel's standard font and size already match.
                    ' Failures, for example with no Excel application, are ignored.
                    If .StandardFont = _instance.ActiveStyle.FontDefaut AndAlso
                        .StandardFontSize = _instance.ActiveStyle.FontSizeDefault Then Return

                    .StandardFont = ActiveStyle.FontDefaut
                    .StandardFontSize = ActiveStyle.FontSizeDefault
                End With

            Catch ex As Exception
                ' ignore
            End Try
        End Sub

        Public Function GetInteriorColorList() As List(Of RngInterior)
            ' Each element is cast, so an entry of another type throws InvalidCastException.
            ' GetFonts and GetNumFormats follow the same pattern.
            Return ActiveStyle.InteriorColorList.Cast(Of RngInterior).ToList
        End Function

        Friend Function GetFonts() As List(Of RngFont)
            Return ActiveStyle.GetFonts.Cast(Of RngFont).ToList
        End Function

        Friend Function GetNumFormats() As List(Of RngNumFormat)
            Return ActiveStyle.NumFormatList.Cast(Of RngNumFormat).ToList
        End Function

        <NonSerialized> Public Event ThemeChanged(themeName As String)
        <NonSerialized> Public Event ThemeOrderChanged()
        <NonSerialized> Public Event ThemeIndexUpdated(oldName As String, newName As String)
        <NonSerialized> Public Event ThemeBeforeDeleted(themeName As String)
        <NonSerialized> Public Event ThemeAfterDeleted(themeName As String)
        <NonSerialized> Public Event ActiveThemeChanged(activeThemeName As String)

        Public Sub UpdateTheme(themeName As String, newTheme As TableStyle)
            ' Example: UpdateTheme("Blue", theme named "Navy"). The old object is first re-keyed
            ' to "Navy" in place in the order list, then replaced by newTheme. After that the
            ' library is saved and ThemeChanged("Navy") is raised.
            If newTheme.Name <> themeName Then UpdateThemeIndex(themeName, newTheme.Name)
            _library(newTheme.Name) = newTheme
            StoreCurrentInstance()
            RaiseEvent ThemeChanged(newTheme.Name)
        End Sub

        Public Sub UpdateThemeIndex(oldName As String, newName As String)
            ' Reads _orderedNames directly, so it must already be filled. Add throws if newName is
            ' already a key, and IndexOf returning -1 makes the assignment throw.
            Dim theme = _library(oldName)
            _library.Remove(oldName)
            _library.Add(newName, theme)
            Dim idx = _orderedNames.IndexOf(oldName)
            _orderedNames(idx) = newName
            RaiseEvent ThemeIndexUpdated(oldName, newName)
        End Sub

        Public Sub DeleteTheme(themeName As String)
            ' Raised before any change, so listeners still see the theme.
            RaiseEvent ThemeBeforeDeleted(themeName)

            Try
                ' Steps run in order: remove from the order list, delete the template file, remove
                ' the dictionary key. Any failure becomes ErrorMessageException, the steps already
                ' done stay done, and nothing is saved.
                OrderedNames.Remove(themeName)
                Dim themeFilePath As String = System.IO.Path.Combine(FileSystem.ExcelTableStylesFolder(True), _library(themeName).templateFile)
                FileDeleter.SaferDelete(themeFilePath)
                _library.Remove(themeName)
            Catch
                Throw New ErrorMessageException(String.Format(Messages.ExcelThemeManager.ErrorDeletingTheme, themeName))
            End Try

            StoreCurrentInstance()
            RaiseEvent ThemeAfterDeleted(themeName)
        End Sub

        Friend Sub CreateThemeAndEdit()
            ' The name "Default Theme" passed below is replaced by AddToStyleLibrary with a name
            ' taken from the template file.
            Dim templateFile As String = _themeCreationService.DefaultTemplatePath
            DuplicateThemeFromTemplateAndEdit(templateFile, "Default Theme")
            StatsTracker.TrackSingleAction(LorviLinActions.XLSNewThemeCreated)
        End Sub

        Friend Sub DuplicateThemeAndEdit(themeNameToDuplicate As String, newThemeName As String)
            ' A name that is not in the library throws KeyNotFoundException.
            Dim rawThemeFilePath As String = _library(themeNameToDuplicate).templateFile
            Dim themeFilePath As String = Path.Combine(FileSystem.ExcelTableStylesFolder(True), rawThemeFilePath)
            DuplicateThemeFromTemplateAndEdit(themeFilePath, newThemeName)
            StatsTracker.TrackSingleAction(LorviLinActions.XLSThemeDuplicated)
        End Sub

        Private Sub DuplicateThemeFromTemplateAndEdit(themeFilePath As String, forcedThemeName As String)
            ' The new theme is created, added, saved, and then opened in the editor on the shared
            ' instance.
            Dim newTheme As TableStyle = _themeCreationService.CreateFromTemplate(themeFilePath, forcedThemeName)
            AddToStyleLibrary(newTheme)
            StoreCurrentInstance()

            Dim themeEditor As New ThemeEditor(Engine.Excel.Application, _instance)
            themeEditor.Edit(newTheme.Name)
        End Sub

        Private Sub AddToStyleLibrary(newTheme As TableStyle)
            ' The name comes from templateFile, overriding any forced name. Library.Add throws if
            ' that name already exists.
            newTheme.Name = GetThemeNameFromFileName(newTheme)
            OrderedNames.Add(newTheme.Name)
            Library.Add(newTheme.Name, newTheme)
        End Sub

        Private Shared Function GetThemeNameFromFileName(theme As TableStyle) As String
            Dim rawThemeName As String = theme.templateFile

            Dim cursor As Integer = 0
            ' Drops the last five characters, the length of ".xlsm". For example, "Ocean.xlsm" (10
            ' characters) gives "Ocean". The extension is not checked, and a name shorter than
            ' five characters throws ArgumentOutOfRangeException.
            Dim nameLength As Integer = rawThemeName.Length - XlsmExtensionLength
            Dim themeName As String = rawThemeName.Substring(cursor, nameLength)

            Return themeName
        End Function

        Private Const XlsmExtensionLength As Integer = 5

        Public Sub SetActiveTheme(index As Integer)
            ' The index is into display order, so the index of a ribbon entry maps directly here.
            ' An index out of range throws. The setter raises ActiveStyleChange, then
            ' ActiveThemeChanged is raised as well.
            Dim themeName As String = OrderedNames(index)
            ActiveStyle = GetThemeByName(themeName)
            RaiseEvent ActiveThemeChanged(themeName)
        End Sub

        Public Sub ShiftThemeOnce(name As String, shiftDirection As ShiftDirection)
            ' Single throws if the name is missing or appears more than once. Only the order list
            ' changes, and it is then saved.
            Dim themeNameToShift As String = _orderedNames.Single(Function(n) n = name)
            _orderedNames.ShiftItemOnce(themeNameToShift, shiftDirection)
            StoreCurrentInstance()
            RaiseEvent ThemeOrderChanged()
        End Sub

        Public Sub SetLibrary(themeDTOs As List(Of TableStyleDTO))
            ' Duplicate names are made unique before the dictionary is built, so ToDictionary
            ' never sees a repeated key.
            Dim themes As List(Of TableStyle) = themeDTOs.Select(Function(DTO) DTO.ToTableStyle()).ToList()
            Dim themeNames As New List(Of String)

            For Each theme As TableStyle In themes
                Dim availableName As String = GetAvailableName(theme.Name, themeNames)

                If theme.Name <> availableName Then
                    theme.Rename(availableName)
                End If

                ' Holds the final names so that later themes are checked against names already
                ' given out, including generated ones.
                themeNames.Add(availableName)
            Next

            Library = themes.ToDictionary(Function(theme) theme.Name, Function(theme) theme)
            ' The order list is reset to dictionary key order, which drops any earlier custom
            ' order.
            _orderedNames = _library.Keys.ToList
        End Sub

        ''' <summary>
        ''' Example: themes named A, A and "A (1)" come out as A, "A (1)" and "A (1) (1)". The third
        ''' is already taken, so it gets its own suffix.
        ''' </summary>
        Private Shared Function GetAvailableName(themeName As String, usedNames As List(Of String)) As String
            If Not usedNames.Contains(themeName) Then Return themeName

            Dim themeNumber As Integer = 1

            While usedNames.Contains(themeName & $" ({themeNumber})")
                themeNumber += 1
            End While

            Return themeName & $" ({themeNumber})"
        End Function

        Public Sub SetLibrary(tableStyles As List(Of TableStyle))
            ' Goes through DTOs so that both overloads share the same duplicate-name handling.
            SetLibrary(tableStyles.Select(Function(style) TableStyleDTO.CreateFrom(style)).ToList)
        End Sub

        Public Function GetThemeByName(name As String) As TableStyle
            ' Linear search over the ordered list. Returns Nothing when no theme has the name.
            Return Themes.FirstOrDefault(Function(n) n.Name = name)
        End Function
    End Class
End Namespace
