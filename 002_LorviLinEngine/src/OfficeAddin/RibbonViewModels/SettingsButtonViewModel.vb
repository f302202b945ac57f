Imports LorviLin.Common.Language
Imports LorviLin.Engine.OfficeAddin.IconProviders
Imports LorviLin.Engine.OfficeAddin.IconProviders.Decorators
Imports LorviLin.Engine.PowerPoint.Templates.UI
Imports LorviLin.Engine.Settings.ViewModels
Imports LorviLin.Stats.Tracking

Namespace OfficeAddin.RibbonViewModels
''' <summary>
''' View model aggregating handling for Settings button and shortcuts in LorviLin tab
''' </summary>
Public Class SettingsButtonViewModel

    ''' <summary>
    ''' Raised when a customization check fails; cleared when the Settings button opens the window.
    ''' </summary>
    Private _showTemplatesAndStylesHotspot As Boolean = False
    Private ReadOnly _iconProviderFactory As IconProviderFactory
    Private ReadOnly _settingsViewModelFactory As SettingsViewModelFactory

    ''' <summary>
    ''' True if user should be notified that a template or style is presnt in the company settings repository
    ''' </summary>
    Public Property ShowTemplatesAndStylesHotspot As Boolean
        Get
            Return _showTemplatesAndStylesHotspot
        End Get
        Private Set(value As Boolean)
            ' Returns early when the value is unchanged, so the ribbon is only invalidated on a
            ' real change.
            If _showTemplatesAndStylesHotspot = value Then
                Return
            End If

            _showTemplatesAndStylesHotspot = value
            LorviLinRibbon.TryInvalidateRibbon()
        End Set
    End Property

    ''' <summary>
    ''' Creates a new view model for settings button in LorviLin tab
    ''' </summary>
    ''' <param name="iconProviderFactory"></param>
    Public Sub New(iconProviderFactory As IconProviderFactory,
                   ByVal settingsViewModelFactory As SettingsViewModelFactory)
        _iconProviderFactory = iconProviderFactory
        _settingsViewModelFactory = settingsViewModelFactory
        ' A failed customization check turns the hotspot on, which adds the badge to the button
        ' icon.
        AddHandler Config.UpdateSystem.Controllers.UIControllers.UIRepositoryChecker.CustomizationFailed,
            AddressOf HandleCustomizationFailed
    End Sub

    Private Sub HandleCustomizationFailed()
        ShowTemplatesAndStylesHotspot = True
    End Sub

    Public Function GetButtonIcon(nameIcon As String) As stdole.IPictureDisp
        ' The badge decorator wraps the provider only while the hotspot is on; the icon is rebuilt
        ' each time the ribbon asks for it after invalidation.
        Dim iconProvider As IIconProvider = _iconProviderFactory.GetIconProvider(False)
        If ShowTemplatesAndStylesHotspot Then iconProvider = New IconWithBadgeProviderDecorator(iconProvider)

        Dim iconData = iconProvider.GetIconOrNothing(nameIcon)
        Dim picture As stdole.IPictureDisp = PictureConverter.IconToPictureDisp(iconData)
        Return picture
    End Function

    ''' <summary>
    ''' Called when user click on the settings button in the LorviLin Ribbon tab
    ''' </summary>
    Public Sub SettingsButton_Click()
        ' With the hotspot on, the window opens on Templates and Styles to show why the badge
        ' appeared; otherwise on its first tab, About.
        Dim tabToShow As SettingsTab? =
                If(ShowTemplatesAndStylesHotspot,
                   SettingsTab.TemplatesAndStyles,
                   SettingsTab.About)
        ' Cleared before opening the window, so the ribbon drops the badge.
        ShowTemplatesAndStylesHotspot = False

        Dim settingsViewModel As SettingsViewModel = _settingsViewModelFactory.Create()
        Engine.Instance.DisplaySettings(settingsViewModel, tabToShow)
    End Sub

    ''' <summary>
    ''' Display the Settings window with the tab Print
    ''' </summary>
    Public Sub PrintSettingsButton_Click()
        Dim tab = SettingsTab.Print
        Dim settingsViewModel As SettingsViewModel = _settingsViewModelFactory.Create()
        Engine.Instance.DisplaySettings(settingsViewModel, tab)
    End Sub

    ''' <summary>
    ''' Display the Settings window with the tab Keyboard shortcuts
    ''' </summary>
    Public Sub KeyboardShortcutsButton_Click()
        Dim tab = SettingsTab.Shortcuts
        Dim settingsViewModel As SettingsViewModel = _settingsViewModelFactory.Create()
        Engine.Instance.DisplaySettings(settingsViewModel, tab)
        StatsTracker.TrackSingleAction(LorviLinActions.DisplayKeyboardShortcutsWindows)
    End Sub

    ''' <summary>
    ''' Dislay the Settings window with the tab "Templates and styles"
    ''' </summary>
    Public Sub PublishCustomizationChanges_Click()
        ' Unlike SettingsButton_Click, this does not clear the hotspot.
        Dim settingsViewModel As SettingsViewModel = _settingsViewModelFactory.Create()
        Engine.Instance.DisplaySettings(settingsViewModel, SettingsTab.TemplatesAndStyles)
    End Sub

End Class
End Namespace
