' Backs the theme manager window: it lists the themes held by a style library and offers commands
' to create, edit, rename, delete, duplicate and reorder them. The theme list is rebuilt from the
' library on each read. Library events for index updates, deletions and order changes raise a
' change notification so the view reads the list again. Rename, delete and move set a modified
' flag, and when the window closes that flag decides whether the library's change handler may
' dispatch its event. Commands that hand off to an editor close the window before doing so.
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.PathAndNameValidation
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.UI.UserPrompts.Warnings
Imports LorviLin.Engine.Tools.UI.Validation
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Utils
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Stats.Tracking

Namespace Excel.MiseEnPage.ThemeManager

    Public Class ThemeManagerViewModel
        Inherits Common.Wpf.NotifyPropertyChangedBase

        Private ReadOnly _application As Microsoft.Office.Interop.Excel.Application

        ''' <summary>
        ''' Declared WithEvents so the Handles clause on ModelChanged can subscribe to this
        ''' library's events.
        ''' </summary>
        Private WithEvents _styleLibrary As StyleLibrary
        ''' <summary>
        ''' Set by rename, delete and move; read only when the window closes.
        ''' </summary>
        Private _isModified As Boolean

        Public Sub New(application As Microsoft.Office.Interop.Excel.Application, styleLibrary As StyleLibrary)
            _application = application
            _styleLibrary = styleLibrary
            _isModified = False
        End Sub

        Public ReadOnly Property ThemesViewModels As ObjectModel.ObservableCollection(Of ThemeViewModel)
            Get
                ' Every read builds a new collection of new view models, so the end flags always
                ' follow the library's current order.
                Dim themeViewModels As ObjectModel.ObservableCollection(Of ThemeViewModel) = _styleLibrary.Themes.Select(Function(theme) New ThemeViewModel(theme)).ToObservableCollection()
                ' With a single theme, that one item gets both IsFirst and IsLast.
                If themeViewModels.Any() Then
                    themeViewModels.First().IsFirst = True
                    themeViewModels.Last().IsLast = True
                End If
                Return themeViewModels
            End Get
        End Property

        ''' <summary>
        ''' Notifying by property name makes bindings read ThemesViewModels again, which rebuilds
        ''' the list from the library.
        ''' </summary>
        Private Sub ModelChanged() Handles _styleLibrary.ThemeIndexUpdated, _styleLibrary.ThemeAfterDeleted, _styleLibrary.ThemeOrderChanged
            NotifyPropertyChanged("ThemesViewModels")
        End Sub

#Region "Commands"

        Public Property NewCommand As ICommand = New ActionCommand(Sub(o) Me.CreateAndEditTheme(o), True, "Theme Manager create and edit")
        Private Sub CreateAndEditTheme(o As Object)
            ' The command parameter must be the window; it closes before the library starts
            ' creating and editing the theme.
            Dim mainWindow As Window = CType(o, Window)
            mainWindow.Close()
            _styleLibrary.CreateThemeAndEdit()
        End Sub


        Public Property EditCommand As ICommand = New ActionCommand(Sub(o) Me.EditTheme(o), True, "Theme Manager edit")
        Private Sub EditTheme(o As Object)
            ' The parameter must be an array holding the window and then the selected theme view
            ' model; any other count does nothing.
            Dim objects As Object() = CType(o, Object())
            If objects.Count <> 2 Then Return
            Dim mainWindow As Window = CType(objects(0), Window)
            Dim selectedTheme As ThemeViewModel = CType(objects(1), ThemeViewModel)
            mainWindow.Close()
            Dim editor = New ThemeEditor(_application, _styleLibrary)
            editor.Edit(selectedTheme.Name)
        End Sub

        Public Property RenameCommand As ICommand = New ActionCommand(Sub(o) Me.OpenRenameDialog(CType(o, ThemeViewModel)), True, "Theme Manager rename theme")
        Private Sub OpenRenameDialog(selectedTheme As ThemeViewModel)

            Dim themeName As String = selectedTheme.Name
            ' The rule set leaves the current name out of the taken names, so keeping it passes
            ' validation; an unchanged result is then treated as no change.
            Dim ruleSet As ITextValidationRuleSet = GetRuleSet(themeName)
            Dim dialog = Global.LorviLin.Engine.Tools.LorviLinTheme.Windows.Input.InputBox.CreateFrom(Messages.ExcelThemeManager.RenameWindowTitle, Messages.ExcelThemeManager.EnterNewName, ruleSet, themeName, 0, Nothing)
            dialog.SaferShowDialogWithOwner(Nothing)
            Dim newName As String = dialog.Input
            If dialog.Canceled OrElse newName = themeName Then Return

            ' The theme object is renamed, the library's index is moved from the old name to the
            ' new one, and then the library is stored.
            Dim theme As TableStyle = _styleLibrary.GetThemeByName(themeName)
            theme.Rename(newName)

            ' Update theme index
            _styleLibrary.UpdateThemeIndex(themeName, newName)

            _styleLibrary.StoreCurrentInstance()

            _isModified = True

            StatsTracker.TrackSingleAction(LorviLinActions.XlsRenameTheme)

        End Sub

        Private Function GetRuleSet(oldName As String) As ITextValidationRuleSet

            Dim themePath As String = Common.Config.FileSystem.ExcelTableStylesFolder(True)
            Dim nameValidator As INameValidator = themePath.GetNameValidator()
            ' Every other ordered name counts as taken, compared ignoring case, so a rename may
            ' keep its own name but not take another theme's.
            Dim excludedNames = _styleLibrary.OrderedNames.Where(Function(name) name <> oldName).ToList()
            Return TextValidationRuleSet.CreateItemNameValidationRuleSet(nameValidator, excludedNames, Messages.ExcelThemeManager.ThemeNameAlreadyExists, ItemIsUnique.Options.IgnoreCase)
        End Function

        Public Property DeleteCommand As ICommand = New ActionCommand(Sub(o) Me.DeleteTheme(CType(o, ThemeViewModel)), True, "Theme Manager delete")
        Private Sub DeleteTheme(selectedTheme As ThemeViewModel)
            ' Nothing is deleted or flagged unless the user confirms.
            If Not ConfirmDeletion(selectedTheme.Name) Then Return

            _styleLibrary.DeleteTheme(selectedTheme.Name)

            _isModified = True

            StatsTracker.TrackSingleAction(LorviLinActions.XLSDeleteTheme)
        End Sub

        Public Property DuplicateCommand As ICommand = New ActionCommand(Sub(o) Me.DuplicateTheme(o), True, "Theme Manager duplicate")
        Private Sub DuplicateTheme(o As Object)
            Dim objects As Object() = CType(o, Object())
            If objects.Count <> 2 Then Return
            Dim mainWindow As Window = CType(objects(0), Window)
            Dim selectedTheme As ThemeViewModel = CType(objects(1), ThemeViewModel)

            Dim themeRule As ITextValidationRuleSet = GetRuleSet(Nothing)
            Dim dialog = Global.LorviLin.Engine.Tools.LorviLinTheme.Windows.Input.InputBox.CreateFrom(Messages.ExcelThemeManager.DuplicateTheme, Messages.ExcelThemeManager.EnterNewName, themeRule, Messages.ExcelThemeManager.DefaultNewThemeName, 0, Nothing)
            dialog.SaferShowDialogWithOwner(Nothing)
            Dim newName As String = dialog.Input
            ' On cancel the window stays open. Otherwise it closes, and the library duplicates the
            ' theme under the new name and opens it for editing; the modified flag is not set on
            ' this path.
            If dialog.Canceled Then Return
            mainWindow.Close()
            _styleLibrary.DuplicateThemeAndEdit(selectedTheme.Name, newName)
        End Sub

        Private Shared Function ConfirmDeletion(themeName As String) As Boolean

            Dim content As String = String.Format(Messages.ExcelThemeManager.ConfirmThemeDeletionDetails, themeName)
            Dim userPromptService As IUserPromptService = Global.LorviLin.Engine.Tools.NinjectHelpers.NinjectKernel.Get(Of IUserPromptService)()
            ' Cancel is made the default button, and only the Confirmation choice returns True, so
            ' any other way of leaving the prompt keeps the theme.
            Dim userChoice As Message.UserChoices = userPromptService.Warn(New UserWarningParameters(Messages.ExcelThemeManager.ConfirmThemeDeletionWindowTitle, content).WithCustomConfirmButtonText(Messages.Common2.Ok).WithCancelAsDefaultButton(True))
            Return userChoice = Message.UserChoices.Confirmation

        End Function

        ''' <summary>
        ''' The parameter is the theme name; each move command shifts that theme one place up or
        ''' down in the library's order.
        ''' </summary>
        Public Property MoveUpCommand As ICommand = New ActionCommand(Sub(o) Me.MoveTheme(CType(o, String), PowerPoint.Templates.Repositories.ShiftDirection.Up), True, "Move template up")

        Public Property MoveDownCommand As ICommand = New ActionCommand(Sub(o) Me.MoveTheme(CType(o, String), PowerPoint.Templates.Repositories.ShiftDirection.Down), True, "Move template down")

        Public Property OnWindowClosingCommand As ICommand = New ActionCommand(AddressOf Me.OnWindowClosing, True, "Window Closing")

        Private Sub OnWindowClosing()
            ' Sessions that changed nothing in place skip the dispatch entirely.
            If Not _isModified Then Return

            _styleLibrary.TemplatesAndStylesChangeHandler.DispatchEventIfNeeded()

        End Sub

        Private Sub MoveTheme(name As String, direction As PowerPoint.Templates.Repositories.ShiftDirection)
            _styleLibrary.ShiftThemeOnce(name, direction)

            _isModified = True

            StatsTracker.TrackSingleAction(LorviLinActions.XLSMoveTheme)
        End Sub

#End Region


    End Class


End Namespace
