Imports System.Resources
Imports System.Xml.Linq
Imports Microsoft.Office.Core
Imports LorviLin.Engine.OfficeAddin.RibbonViewModels
Imports LorviLin.Engine.PowerPoint.Templates.UI
Imports LorviLin.Engine.Tools.NinjectHelpers

Namespace OfficeAddin
    ''' <summary>
    ''' What the ribbons of the three hosts share: the ribbon XML Office asks for, adapted by
    ''' LorviLinRibbon to the licence and the Office version, the labels and icons from the
    ''' resources, the enabling that follows the licence, and the Settings button. Each job's button
    ''' of a host's ribbon calls the engine member that starts the job, and only once the ribbon is
    ''' activated (a licence found); before that a press does nothing.
    ''' </summary>
    Public MustInherit Class LorviLinHostRibbon
        Inherits LorviLinRibbon
        Implements IRibbonExtensibility, IRibbonUpdater

        Private ReadOnly _addIn As ILorviLinAddIn
        Private ReadOnly _ribbonXml As XElement

        ''' <param name="ribbonXml">The ribbon XML before LorviLinRibbon adapts it.</param>
        Protected Sub New(addIn As ILorviLinAddIn, ribbonXml As XElement)
            _addIn = addIn
            _ribbonXml = ribbonXml
            ResourceMan = New ResourceManager("LorviLin.Engine.RibbonLabels", GetType(LorviLinRibbon).Assembly)
            IconProviderFactory = New IconProviders.IconProviderFactory(ResourceMan)
        End Sub

        Protected Overrides ReadOnly Property LorviLinAddIn As ILorviLinAddIn
            Get
                Return _addIn
            End Get
        End Property

        Public Function GetCustomUI(ribbonID As String) As String Implements IRibbonExtensibility.GetCustomUI
            Return EditRibbonXMLDynamically(_ribbonXml.ToString())
        End Function

        Protected Overrides Sub RemoveNonExistingControls(ribbonDocument As XDocument)
            RemoveControlsWithoutCallback(ribbonDocument)
        End Sub

        ''' <summary>No formatting previews are cached unless a host's ribbon says otherwise.</summary>
        Protected Overrides Sub ClearFormattingPreviewCaches()
        End Sub

        ''' <summary>
        ''' The ribbon is enabled when a licence is found, unless asked to disable; the controls then
        ''' re-read their state.
        ''' </summary>
        Public Overrides Sub UpdateEnabling(forceDisable As Boolean)
            If Not forceDisable AndAlso Tools.Licensing.LicensingSystem.HasLicenseAndIsActivated() Then
                ActivateRibbon()
            Else
                DeactivateRibbon()
            End If
        End Sub

        Private Sub TryUpdateEnabling(forceDisable As Boolean) Implements IRibbonUpdater.TryUpdateEnabling
            UpdateEnabling(forceDisable)
        End Sub

        ''' <summary>The Settings button's view model, made at the first click (its factory comes from the kernel).</summary>
        Private ReadOnly Property SettingsViewModel As SettingsButtonViewModel
            Get
                If _settingsViewModel Is Nothing Then _settingsViewModel = New SettingsButtonViewModel(IconProviderFactory, NinjectKernel.Get(Of SettingsViewModelFactory)())
                Return _settingsViewModel
            End Get
        End Property
        Private _settingsViewModel As SettingsButtonViewModel

        Public Sub SettingsButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then SettingsViewModel.SettingsButton_Click()
        End Sub
    End Class
End Namespace
