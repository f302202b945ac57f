' Turns the host's ribbon XML into the ribbon Office shows, then answers Office's callbacks for
' clicks, labels, tooltips, images, dynamic menus and visibility. At load,
' EditRibbonXMLDynamically labels and places the tabs, grafts in the customization and dev groups,
' and prunes controls. After that, Office calls the public methods by the names given in the XML.
' Shared state (Ribbon, ResourceMan, IconProviderFactory and _controls) is set once and read by
' every callback, while the per-instance IsRibbonActivated flag gates most actions. RibbonLoad
' must run before the endpoint and design-system callbacks, because they use the objects it
' creates. Changes in activation or settings only reach the screen through Invalidate, which makes
' Office call the get callbacks again.
Imports System.Reflection
Imports System.Resources
Imports System.Text
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Microsoft.Office.Core
Imports stdole
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Activation
Imports LorviLin.Engine.Activation.UI.ViewModels
Imports LorviLin.Engine.Activation.UI.Views
Imports LorviLin.Engine.Apps.CloudCustomization
Imports LorviLin.Engine.Commands
Imports LorviLin.Engine.Commands.CommandExtensions
Imports LorviLin.Engine.Commands.Effects.CSharp.Sections.Effects
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.Config.Base
Imports LorviLin.Engine.Config.TabPosition
Imports LorviLin.Engine.Feedback
Imports LorviLin.Engine.IntegratorTools
Imports LorviLin.Engine.OfficeAddin.IconProviders
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.OfficeAddin.LorviLinAddIn
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.AutoUpdate
Imports LorviLin.Engine.Tools.AutoUpdate.AutoUpdateInterface
Imports LorviLin.Engine.Tools.AutoUpdate.Helpers
Imports LorviLin.Engine.Tools.Debugging
Imports LorviLin.Engine.Tools.DevReleases
Imports LorviLin.Engine.Tools.EndpointTesting
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Stats.Tracking

Namespace OfficeAddin

Public MustInherit Class LorviLinRibbon

    ''' <summary>
    ''' AdaptIntegratorTab writes this label onto the tab whose idQ is LorviLin:Integrator,
    ''' replacing whatever label the XML carries.
    ''' </summary>
    Private Const IntegratorTabName As String = "LorviLin 🛠"

#Region ""

    ''' <summary>
    ''' Id of a placeholder element that AddXml swaps for the dev ribbon part. It is only looked up
    ''' when the LorviLin tab survives, and then the XML must contain it or First throws.
    ''' </summary>
    Private Const DevFeaturesGroup As String = "DevFeaturesGroup"

    ''' <summary>
    ''' Id of the placeholder that AddXml always replaces with the customization part, so the ribbon
    ''' XML must contain an element with this id.
    ''' </summary>
    Private Const CustomizationGroup As String = "CustomizationGroup"

#End Region

    ''' <summary>
    ''' Stays Nothing until RibbonLoad stores what Office hands over, which is why invalidation
    ''' calls go through Ribbon?. and TryInvalidateRibbon.
    ''' </summary>
    Public Shared Ribbon As Microsoft.Office.Core.IRibbonUI

    ''' <summary>
    ''' GetResourceFromManager reads every label, title and tip from this manager in
    ''' LangManager.LorviLinUICulture, so it must be assigned before Office asks for any text.
    ''' </summary>
    Public Shared ResourceMan As ResourceManager

    ''' <summary>
    ''' GetButtonImages asks this factory for either the large or the regular icon provider,
    ''' depending on the image name suffix.
    ''' </summary>
    Public Shared IconProviderFactory As IconProviderFactory

    ''' <summary>
    ''' Shared so the Shared InvalidateEndpointsControls can reach it. It is recreated on every
    ''' RibbonLoad and is Nothing before the first one.
    ''' </summary>
    Private Shared _controls As CommonRibbonControls

    Protected MustOverride ReadOnly Property LorviLinAddIn As ILorviLinAddIn

    ''' <summary>
    ''' Built in RibbonLoad around the same _controls instance, so the endpoint callbacks depend on
    ''' RibbonLoad having run first.
    ''' </summary>
    Private _endpointsRibbon As EndpointsRibbonActivation

    Private ReadOnly _customizationRibbon As New CustomizationRibbon

    ''' <summary>
    ''' Holds the last design-system pane that Engine returned. DesignSystemButton_Click hides it or
    ''' replaces it with a new one.
    ''' </summary>
    Private WithEvents _designSystemPane As Microsoft.Office.Tools.CustomTaskPane

    ''' <summary>
    ''' Receives the IRibbonUI when Office loads the ribbon. Keeping it in the shared Ribbon field
    ''' is what lets every later Invalidate or InvalidateControl refresh the controls.
    ''' </summary>
    Public Overridable Sub RibbonLoad(ribbonUI As Microsoft.Office.Core.IRibbonUI)
        Log.Info("Loading Ribbon")
        Ribbon = ribbonUI
        _controls = New CommonRibbonControls
        _endpointsRibbon = New EndpointsRibbonActivation(_controls)
    End Sub

    ''' <summary>
    ''' Parses the XML, edits the tree in place through the helpers below, and serializes it back.
    ''' Each lookup uses First, so a missing tab or placeholder throws InvalidOperationException and
    ''' no ribbon string is returned.
    ''' </summary>
    Protected Function EditRibbonXMLDynamically(ribbonXml As String) As String
        ' Load our XML doc
        Dim doc As XDocument = XDocument.Parse(ribbonXml)

        ' The order matters. When the LorviLin tab is removed because the product is unavailable,
        ' the dev parts, gallery changes, control pruning and custom controls are all skipped. The
        ' customization group is always inserted.
        Dim licensingWorks = AdaptLorviLinTab(doc)
        ' The Integrator tab is relabelled even when the LorviLin tab was just removed, so that
        ' tab must exist in every host's XML.
        AdaptIntegratorTab(doc)
        AddXml(doc, CustomizationGroup, My.Resources.CustomizationRibbonPart)

        If licensingWorks Then
            ' The dev group only comes in with a working license, and the derived hook then adds
            ' host-specific dev controls to the same group.
            AddXml(doc, DevFeaturesGroup, My.Resources.DevRibbonPart)
            AddApplicationSpecificDevRibbonPart(doc, DevFeaturesGroup)
            AdaptGalleries(doc)
            ' Pruning runs after both grafted parts are in place, so controls inside them are
            ' checked too, and before AddCustomControls, so custom controls are never pruned here.
            RemoveNonExistingControls(doc)
            AddCustomControls(doc)
        End If

        ' ToString writes xmlns="" on elements that came from namespace-less resource text and now
        ' sit under the customui namespace. Removing that text lets them inherit the ribbon
        ' namespace in the string Office reads.
        Return doc.ToString().Replace("xmlns=""""", "")
    End Function

    Protected MustOverride Sub RemoveNonExistingControls(ribbonDocument As XDocument)

    ''' <summary>
    ''' Removes the controls naming a callback (an attribute onXxx, getXxx or loadImage) that this
    ''' ribbon has no public method for, such as a shared part's control another host's ribbon
    ''' handles: Office would refuse the whole ribbon for one missing callback.
    ''' </summary>
    Protected Sub RemoveControlsWithoutCallback(ribbonDocument As XDocument)
        ' GetType is the runtime type, so public methods declared in the derived host ribbon count
        ' as callbacks too. Overloads share a name and collapse into one entry.
        Dim callbacks As New HashSet(Of String)(Me.GetType().GetMethods(BindingFlags.Public Or BindingFlags.Instance).Select(Function(method) method.Name))
        ' Descendants skips the root element, so the root's own attributes are never checked. For
        ' example, getLabel="GetControlLabel" keeps its element because that method is public,
        ' while onAction="Missing" removes the element together with all its children.
        ribbonDocument.Root.Descendants() _
            .Where(Function(element) element.Attributes().Any(Function(attribute) IsCallbackAttribute(attribute.Name.LocalName) AndAlso Not callbacks.Contains(attribute.Value))) _
            .Remove()
    End Sub

    Private Shared Function IsCallbackAttribute(attributeName As String) As Boolean
        ' The prefix checks are case-sensitive, so any attribute whose name starts with "on" or
        ' "get" is treated as a callback, but "loadImage" only matches exactly.
        Return attributeName.StartsWith("on") OrElse attributeName.StartsWith("get") OrElse attributeName = "loadImage"
    End Function

#Region "Main tabs"

    ''' <summary>
    ''' Application-specific controls can be manually added by overriding this function.
    ''' </summary>
    Protected Overridable Sub AddCustomControls(ribbonDocument As XDocument)
    End Sub

    ''' <summary>
    ''' Only displayed if the user has a valid license and if it includes LorviLin
    ''' </summary>
    ''' <returns>the visibility of LorviLin Tab</returns>
    Private Shared Function AdaptLorviLinTab(ribbonDocument As XDocument) As Boolean
        ' idQ is the qualified id attribute. If no element carries LorviLin:Finance, First throws
        ' and the whole XML edit fails.
        Dim element As XElement = ribbonDocument.Descendants() _
            .First(Function(x) x.Attribute("idQ")?.Value = "LorviLin:Finance")

        ' Removing the tab here and returning False is what makes EditRibbonXMLDynamically skip
        ' the dev part, gallery changes, pruning and custom controls.
        If Not FeatureManager.GetInstance().IsLorviLinAvailableInCurrentOfficeApp() Then
            element.Remove()
            Return False
        Else
            ' insertBeforeMso TabHome puts the tab ahead of the built-in Home tab. For Last, the
            ' position written in the XML is left unchanged.
            If GetTabPositionInRibbon() = LorviLinTabPosition.First Then
                element.SetAttributeValue("insertBeforeMso", "TabHome")
            End If
            ' The tab label comes from the effective account settings each time the XML is built,
            ' so a changed name only shows after the ribbon XML is built again.
            element.SetAttributeValue("label", AccountSettings.EffectiveSettings.EffectiveSettings.Instance.LorviLinAddInTabName)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Ranking of the LorviLin tab in the ribbon.
    ''' </summary>
    Private Shared Function GetTabPositionInRibbon() As LorviLinTabPosition
        ' Only an explicit Last in the account settings wins outright. Any other setting,
        ' including First, defers to FeatureManager, so a setting of First with a default of Last
        ' still yields Last.
        If AccountSettings.EffectiveSettings.EffectiveSettings.Instance.LorviLinTabPosition = LorviLinTabPosition.Last Then _
            Return LorviLinTabPosition.Last

        Return FeatureManager.GetInstance().GetDefaultTabPositionInRibbon()
    End Function

    Private Shared Sub AdaptIntegratorTab(ribbonDocument As XDocument)
        ' Same lookup as for the LorviLin tab: First throws if no element has idQ
        ' LorviLin:Integrator.
        Dim element As XElement = ribbonDocument.Descendants() _
            .First(Function(x) x.Attribute("idQ")?.Value = "LorviLin:Integrator")

        element.SetAttributeValue("label", IntegratorTabName)
    End Sub

    Private Sub AdaptGalleries(ribbonDocument As XDocument)
        ' The galleries are collected before the version check. Since the filter requires
        ' showLabel="false", the later Attribute("showLabel") call can never return Nothing.
        Dim galleriesWithInvisibleLabel As List(Of XElement) = ribbonDocument.Descendants() _
            .Where(Function(x) x.Name.LocalName = "gallery" AndAlso x.Attribute("showLabel")?.Value = "false").ToList()

        ' Below Office 2016 the showLabel attribute is dropped from those galleries. On 2016 or
        ' later they keep showLabel="false".
        If Not LorviLinAddIn.IsOfficeVersionEqualOrAbove(OfficeVersions.v2016) Then
            For Each item As XElement In galleriesWithInvisibleLabel
                item.Attribute("showLabel").Remove()
            Next
        End If
    End Sub

    Private Shared Sub AddXml(ribbonDocument As XDocument, groupName As String, ribbonPart As String)
        ' Takes the first element whose id equals groupName and swaps it, with its whole subtree,
        ' for the parsed part. XElement.Parse throws if the resource text is not well-formed XML.
        Dim newNode As XElement = ribbonDocument.Descendants().First(Function(item) item.Attribute("id")?.Value = groupName)
        Dim replacement As XElement = XElement.Parse(ribbonPart)
        newNode.ReplaceWith(replacement)
    End Sub

    ''' <summary>
    ''' Hook called only with a working license, right after the dev part has been grafted. The base
    ''' version adds nothing.
    ''' </summary>
    Protected Overridable Sub AddApplicationSpecificDevRibbonPart(ribbonDocument As XDocument, groupName As String)
    End Sub

#End Region

#Region "License management"

    Public Sub GetLicenseButton_Click(control As Microsoft.Office.Core.IRibbonControl)
        ' All commands related to Licensing activation should not be allowed without activation
        ShowActivationFormOrEnableAddinIfValidLicence()
    End Sub

    ''' <summary>
    ''' Worked cases: with ExcelLink active and Branding inactive the result is Large; with both
    ''' active, or with ExcelLink inactive, the result is Regular.
    ''' </summary>
    Public Function LargeIfExcelLinkStandalone(control As Microsoft.Office.Core.IRibbonControl) As Microsoft.Office.Core.RibbonControlSize
        ' Large size is used only when ExcelLink is licensed without LorviLin, which is when
        ' ExcelLink controls stand alone.
        If _
            FeatureManager.GetInstance().IsFeatureActive(Features.ExcelLink) _
            AndAlso Not FeatureManager.GetInstance().IsFeatureActive(Features.Branding) Then
            Return Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Else
            Return Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeRegular
        End If
    End Function

    Private Shared Sub ShowActivationForm()
        ' The two Messages strings supply the window's heading and prompt, and the shared
        ' SystemState instance is passed along with them.
        Dim viewmodel = New ActivationScreenViewModel(
            Messages.Instance.Onboarding.ActivationWindow.ActivateTheNewFeatures,
            Messages.Instance.Onboarding.ActivationWindow.EnterEmailOrLicenseCode,
            Nothing,
            True,
            LocalSettings.SystemState.Instance)
        Dim view = New ActivationScreen(viewmodel)

        Try
            ' The dialog is shown modally. An exception while showing it is logged rather than
            ' thrown, so the Office callback still returns normally.
            view.SaferShowDialogWithOwner()
        Catch ex As Exception
            Log.Error($"Could not display {view.Name}", ex)
        End Try
    End Sub

    Private Sub ShowActivationFormOrEnableAddinIfValidLicence()
        ' With a license that is present and activated, ActivateRibbon flips the flag and
        ' invalidates. Otherwise the modal activation window runs first, and the Invalidate below
        ' then picks up whatever changed inside it.
        If LicensingSystem.HasLicenseAndIsActivated(True) Then
            ActivateRibbon()
        Else
            ShowActivationForm()
        End If
        ' Needed to update the ribbon (some controls can be unavailable depending on licencing conditions)
        Ribbon?.Invalidate()
    End Sub

#End Region

#Region "Additional features functionality"

    Public Sub HelpButton_Click(control As IRibbonControl)
        ' Each link button below does nothing until the ribbon is activated. Where the page opens
        ' before the tracking call, an exception from Process.Start skips the tracking.
        If Not IsRibbonActivated Then Return
        StatsTracker.TrackSingleAction(LorviLinActions.Help)
        Process.Start(EndPoints.LorviLinSupportAddress)
    End Sub

    Public Sub WebinarsButton_Click(control As IRibbonControl)
        If Not IsRibbonActivated Then Return
        StatsTracker.TrackSingleAction(LorviLinActions.ClickWebinarPage)
        Process.Start(EndPoints.LorviLinWebinarsAddress)
    End Sub

    Public Sub TutorialsButton_Click(control As IRibbonControl)
        If Not IsRibbonActivated Then Return
        Process.Start(EndPoints.LorviLinTutorialsAddress)
        StatsTracker.TrackSingleAction(LorviLinActions.DisplayVideoTutorialPage)
    End Sub

    Public Sub FeedbackButton_Click(control As IRibbonControl)
        If Not IsRibbonActivated Then Return
        FeedbackHelper.OpenFeedbackSurvey()
    End Sub

    Public Sub UserGuidesButton_Click(control As IRibbonControl)
        If Not IsRibbonActivated Then Return
        Process.Start(EndPoints.LorviLinUserGuidesAddress)
        StatsTracker.TrackSingleAction(LorviLinActions.DisplayUserGuidesPage)
    End Sub

    Public Sub ContactSupportButton_Click(control As IRibbonControl)
        If Not IsRibbonActivated Then Return
        ' Sends the log with an empty string as the only argument.
        MailSender.SendLogToSupport(String.Empty)
    End Sub

    Public Function GetButtonImages(imageName As String) As IPictureDisp

        ' The suffix test ignores case, and the name is cut at its first dot. "Foo.Large" gives
        ' the large provider and the name "Foo", "Foo" gives the regular provider, and
        ' "Foo.Bar.Large" gives "Foo".
        Dim isLargeIcon As Boolean = imageName.EndsWith(".Large", StringComparison.OrdinalIgnoreCase)
        imageName = imageName.Split("."c)(0)

        Dim chosenProvider As IIconProvider = IconProviderFactory.GetIconProvider(isLargeIcon)

        Return GetButtonImages(imageName, chosenProvider)
    End Function

    Public Function GetCheckboxImageForGallery(state As Boolean) As IPictureDisp
        ' Neither checkbox name ends with .Large, so gallery checkboxes always come from the
        ' regular-size provider.
        Dim coreImageName As String = If(state, "CHECKBOX CHECKED", "CHECKBOX EMPTY")
        Return GetButtonImages(coreImageName)
    End Function

    Private Shared Function GetButtonImages(imageName As String, iconProvider As IIconProvider) As IPictureDisp
        ' The provider may return Nothing for an unknown name, and that value is handed straight
        ' to the converter.
        Dim iconFromRessource As Icon = iconProvider.GetIconOrNothing(imageName)
        Return PictureConverter.IconToPictureDisp(iconFromRessource)
    End Function

    Private Shared _showtemplatesAndStylesHotspot As Boolean = False

    Public Shared Property ShowTemplatesAndStylesHotspot As Boolean
        Get
            Return _showtemplatesAndStylesHotspot
        End Get
        Set(value As Boolean)
            ' Assigning the current value returns early, so only a real change triggers a full
            ' ribbon refresh.
            If _showtemplatesAndStylesHotspot = value Then Return
            _showtemplatesAndStylesHotspot = value
            TryInvalidateRibbon()
        End Set
    End Property

#End Region

#Region "Customization Manager"

    Public Sub GenerateSetupButton_Click(control As IRibbonControl)
        _customizationRibbon.ShowSetupGenerationWindow()
    End Sub

    Public Sub UseDefaultCustomizationFolderButton_Click(control As IRibbonControl, pressed As Boolean)
        ' The pressed argument is ignored: the click always points the config folder at the
        ' default. InvalidateControl then makes Office re-query this control's state.
        If Not UserIsIntegrator(control) Then Return
        _customizationRibbon.PointConfigFolderOnDefault()
        Ribbon?.InvalidateControl("UseDefaultCustomizationFolderButton")
    End Sub

    Public Sub UseConfiguredCustomizationFolderButton_Click(control As IRibbonControl, pressed As Boolean)
        If Not UserIsIntegrator(control) Then Return
        ' Mirrors the default-folder button, but points the config at the configured repository
        ' folder before refreshing only this control.
        _customizationRibbon.PointConfigFolderOnGitRepo()
        Ribbon?.InvalidateControl("UseConfiguredCustomizationFolderButton")
    End Sub

    Public Function GetCurrentVersionLabel(control As IRibbonControl) As String
        Return CustomizationRibbon.GetCurrentVersionLabel()
    End Function
    Public Function GetProductionVersionsMenu(control As IRibbonControl) As String
        ' A dynamic-menu callback has to return the menu XML string, so the task is waited on
        ' through Result before returning.
        Return _customizationRibbon.GetProductionVersionsMenu().Result
    End Function

    ''' <summary>
    ''' Office gets the Task back at the first incomplete Await. The version switch continues
    ''' afterwards on the captured context.
    ''' </summary>
    Public Async Function SwitchToVersion(control As IRibbonControl) As Task
        If Not IsRibbonActivated Then Return
        Await _customizationRibbon.SwitchToVersion(control)
    End Function

    Public Function IsDesktopCustomizationUsed(control As IRibbonControl) As Boolean
        ' Both state checks return False for anyone who is not an activated integrator, whatever
        ' the customization in use.
        Return UserIsIntegrator(control) AndAlso CustomizationRibbon.IsDesktopCustomizationUsed()
    End Function


    Public Function IsDefaultCustomizationUsed(control As IRibbonControl) As Boolean
        Return UserIsIntegrator(control) AndAlso CustomizationRibbon.IsDefaultCustomizationUsed()
    End Function

    Public Function GetCurrentCustomizationLabel(control As IRibbonControl) As String
        ' Non-integrators get an empty label instead of the current customization name.
        Return If((UserIsIntegrator(control)), _customizationRibbon.GetCurrentCustomizationLabel(), "")
    End Function

    Public Function GetCurrentCustomizationToolTip(control As IRibbonControl) As String
        Return _customizationRibbon.GetCurrentCustomizationToolTip()
    End Function

    Public Function GetCustomizationMenu(control As IRibbonControl) As String
        Return _customizationRibbon.GetCustomizationMenu()
    End Function

    Public Sub OnCloudCustomizationSwitch(control As IRibbonControl)
        _customizationRibbon.OnCloudCustomizationSwitchAction()
    End Sub


    Public Sub OnCustomizationSaveAction(control As IRibbonControl)
        CustomizationRibbon.OnCustomizationSaveAction()
    End Sub

    Public Sub OnCustomizationSwitchAction(control As IRibbonControl)
        _customizationRibbon.OnCustomizationSwitchAction()
    End Sub

    Public Function GetCurrentClientCode(control As IRibbonControl) As String
        Return _customizationRibbon.GetCurrentClientCode()
    End Function

    Public Sub OnCustomizationDiscardAction(control As IRibbonControl)
        _customizationRibbon.OnCustomizationDiscardAction()
    End Sub

    Public Sub DownloadCloudCustomizationButton_Click(control As IRibbonControl)
        _customizationRibbon.DownloadCloudCustomization()
    End Sub

#End Region

#Region "Dev Features"

    Public Sub DesignSystemButton_Click(control As Microsoft.Office.Core.IRibbonControl)
        If Not UserIsIntegratorOrDebug(control) Then Return
        If Not IsRibbonActivated Then Return
        ' Works as a toggle. A visible pane is hidden; if there is no pane, or it is hidden,
        ' Engine builds a new one and the field points to it.
        If _designSystemPane IsNot Nothing AndAlso _designSystemPane.Visible Then
            _designSystemPane.Visible = False
        Else
            _designSystemPane = Engine.Instance.DisplayDesignSystem()
        End If
        ' Invalidating the button makes Office ask again for its state after the toggle.
        _controls.DesignSystemButton.Invalidate()
    End Sub

    Public Sub EndpointsButton_Click(control As Microsoft.Office.Core.IRibbonControl, pressed As Boolean)
        If Not UserIsIntegratorOrDebug(control) Then Return
        ' All endpoint buttons are refreshed after any one changes, because activating one
        ' endpoint can change the pressed state of the others.
        _endpointsRibbon.ChangeEndpointActivationState(control, pressed)
        InvalidateEndpointsControls()
    End Sub

    Public Function EndpointsButton_Pressed(control As Microsoft.Office.Core.IRibbonControl) As Boolean
        If Not UserIsIntegratorOrDebug(control) Then Return False
        Return _endpointsRibbon.IsEndpointActivated(control)
    End Function

    ''' <summary>
    ''' Refreshes every endpoint control in turn. It is Shared so other code can call it, but it
    ''' needs RibbonLoad to have filled _controls.
    ''' </summary>
    Public Shared Sub InvalidateEndpointsControls()
        _controls.EndpointsProductionButton.Invalidate()
        _controls.EndpointsProduction2Button.Invalidate()
        _controls.EndpointsTestingButton.Invalidate()
        _controls.EndpointsDevelopButton.Invalidate()
        _controls.EndpointsLocalButton.Invalidate()
        _controls.EndpointsCheckLicenseButton.Invalidate()
        _controls.EndpointsDownloadAccountSettingsButton.Invalidate()
        _controls.EndpointsSendStatsButton.Invalidate()
    End Sub

    Public Sub EndpointsCallAnAPIButton_Click(control As Microsoft.Office.Core.IRibbonControl)
        If Not UserIsIntegratorOrDebug(control) Then Return
        Dim window As New ApiCallsWindow()
        window.SaferShowDialogWithOwner()
    End Sub

    Public Sub EndpointsResetToDefaultButton_Click(control As Microsoft.Office.Core.IRibbonControl)
        If Not UserIsIntegratorOrDebug(control) Then Return
        ' After the endpoints are reset, the same full refresh brings the buttons back in line
        ' with the defaults.
        DebugEndpointsManager.ResetEndpoints()
        InvalidateEndpointsControls()
    End Sub

#End Region

#Region "Debug Tools"

    ''' <summary>
    ''' Prefix on generated menu button ids. SwitchToDevVersionAction strips it to get the pipeline
    ''' run id back, for example "dev_1234" becomes "1234".
    ''' </summary>
    Private Const DevVersionControlPrefix As String = "dev_"

    Public Function GetDevVersionsMenu(control As IRibbonControl) As String
        Return GetDevVersionsMenu().Result
    End Function

    Private Async Function GetDevVersionsMenu() As Task(Of String)
        Dim releases As IList(Of DevRelease) = Await DevReleaseLocator.ListDevelopmentReleases()
        ' The menu root declares the customui namespace because the string is returned whole as a
        ' dynamic menu. With no releases, it is an empty menu element.
        Dim menu As New StringBuilder("<menu xmlns=""http://schemas.microsoft.com/office/2006/01/customui"" >")
        For Each release As DevRelease In releases
            menu.Append($"<button id=""{DevVersionControlPrefix}{release.PipelineRunID}"" label=""{release.ReleaseDateAsString} [{release.FolderName}] {release.BranchName}"" onAction=""SwitchToDevVersion"" />")
        Next
        menu.Append("</menu>")
        Return menu.ToString()
    End Function

    Public Async Function SwitchToDevVersion(control As IRibbonControl) As Task
        Dim toasterHelper As New ForceUpdateToasterHelper()
        ' The whole download-and-install sequence runs inside the helper's installation toaster,
        ' with the clicked control passed through.
        Await toasterHelper.WithInstallationToaster(AddressOf SwitchToDevVersionAction, control)
    End Function

    Private Async Function SwitchToDevVersionAction(control As IRibbonControl) As Task
        ' Replace removes every occurrence of the prefix, not only the leading one.
        Dim pipelineRunId As String = control.Id.Replace(DevVersionControlPrefix, "")
        Dim downloadUrl As String = Await DevReleaseLocator.GetArtifactDownloadUrlAsync(pipelineRunId)
        Dim setupPath As String = Await DevReleaseDownloader.DownloadRelease(downloadUrl)
        ' ForceInstall runs on a thread-pool thread. DirectCast throws InvalidCastException if the
        ' repository's instance is not an UpdateForcer.
        Await Task.Run(Sub() DirectCast(AutoUpdaterRepository.UpdateForcerInstance, UpdateForcer).ForceInstall(setupPath))
    End Function

    Public Sub GarbageCollectorButton_Click(control As Microsoft.Office.Core.IRibbonControl)
        Com.GarbageCollect()
    End Sub

    Public Sub ClearCachesButton_Click(control As Microsoft.Office.Core.IRibbonControl)
        ClearFormattingPreviewCaches()
    End Sub

    Protected MustOverride Sub ClearFormattingPreviewCaches()

#End Region

#Region "Translations and specific controls handling"

    Public Function GetLorviLinTabKeytip(control As IRibbonControl) As String
        Return LorviLinAddInHelper.GetLorviLinTabKeytip()
    End Function

    Public Function GetControlTitle(control As IRibbonControl) As String
        ' Resource keys are the control id plus a suffix, for example "HelpButton" reads
        ' "HelpButton.Title". The helpers below use ".Label", ".ScreenTip" and ".SuperTip" in the
        ' same way.
        Return GetResourceFromManager(control.Id & ".Title")
    End Function

    Public Function GetControlLabel(control As IRibbonControl) As String
        Return GetLabel(control.Id)
    End Function

    Public Function GetControlLabelWithPreviewAppended(control As IRibbonControl) As String
        ' Same label lookup, with Messages adding its preview suffix to the result.
        Return Messages.AppendPreviewSuffix(GetLabel(control.Id))
    End Function

    Public Shared Function GetLabel(item As String) As String
        Return GetResourceFromManager(item & ".Label")
    End Function

    Private Shared Function GetToolTip(item As String) As String
        Return GetResourceFromManager(item & ".ScreenTip")
    End Function

    Private Shared Function GetSuperTip(item As String) As String
        Return GetResourceFromManager(item & ".SuperTip")
    End Function

    Public Function GetControlToolTip(control As IRibbonControl) As String
        Return GetToolTipWithShortcut(control.Id)
    End Function

    Private Function GetToolTipWithShortcut(name As String) As String
        Dim resourceFromManager As String = GetToolTip(name)
        ' When a shortcut exists it is appended in parentheses. For example, the tip "Help" with
        ' the shortcut "F1" becomes "Help (F1)".
        Dim shortcut As String = LorviLinAddInHelper.GetShortCutKeyFromButtonName(name)
        If Not shortcut Is Nothing Then
            resourceFromManager = $"{resourceFromManager} ({shortcut})"
        End If
        Return resourceFromManager
    End Function

    Public Function GetControlSuperTip(control As IRibbonControl) As String
        Return GetSuperTip(control.Id)
    End Function

    Public Function GetTagLabel(control As IRibbonControl) As String
        ' The Tag variants look up resources by the control's tag instead of its id, so several
        ' controls can share one set of texts.
        Return GetLabel(control.Tag)
    End Function

    Public Function GetTagToolTip(control As IRibbonControl) As String
        Return GetToolTipWithShortcut(control.Tag)
    End Function

    Public Function GetTagSuperTip(control As IRibbonControl) As String
        Return GetSuperTip(control.Tag)
    End Function

#End Region

#Region "Activation states management"

    Protected Shared Function GetResourceFromManager(item As String) As String
        Return CStr(ResourceMan.GetObject(item, LangManager.LorviLinUICulture))
    End Function

    Protected Shared Function GetResourceText(resourceName As String) As String

        ' GetExecutingAssembly is the assembly that contains this base class, which may not be the
        ' derived host's assembly.
        Dim a As Assembly = Assembly.GetExecutingAssembly()
        Dim names As String() = a.GetManifestResourceNames()

        For i = 0 To names.Length - 1
            ' Names are compared case-insensitively against full manifest resource names. The
            ' first match is read to the end, and Nothing is returned if none match.
            If [String].Compare(resourceName, names(i), StringComparison.OrdinalIgnoreCase) = 0 Then
                Using s As New System.IO.StreamReader(a.GetManifestResourceStream(names(i)))
                    If s IsNot Nothing Then
                        Return s.ReadToEnd()
                    End If
                End Using
            End If
        Next

        Return Nothing
    End Function

    Public MustOverride Sub UpdateEnabling(forceDisable As Boolean)

    Public Function UserIsAdmin(control As IRibbonControl) As Boolean
        ' Requires all three: an admin or integrator user, an activated ribbon, and a license
        ' including Branding.
        Return FeatureManager.GetInstance().IsAdminOrIntegrator() AndAlso IsRibbonActivated AndAlso FeatureManager.GetInstance().IsFeatureActive(Features.Branding)
    End Function

    Public Function IsAddinRegistered(control As Microsoft.Office.Core.IRibbonControl) As Boolean
        Return IsRibbonActivated
    End Function

    Public Function NotIsAddinRegistered(control As Microsoft.Office.Core.IRibbonControl) As Boolean
        Return Not IsRibbonActivated
    End Function

    Public Function LicenseIncludesBrandingFeatures(control As IRibbonControl) As Boolean
        Return RibbonActivatedAndLicenseIncludes(Features.Branding)
    End Function

    Public Function LicenseIncludesPowerBiLink(control As IRibbonControl) As Boolean
        Return RibbonActivatedAndLicenseIncludes(Features.PowerBiLink)
    End Function

    Public Function LicenseIncludesExcelLink(control As IRibbonControl) As Boolean
        ' The OrElse branch skips the activation check, so admins and integrators see ExcelLink
        ' controls even before activation.
        Return RibbonActivatedAndLicenseIncludes(Features.ExcelLink) OrElse _
         UserIsAdminOrIntegrator(control)
    End Function

    Protected Function RibbonActivatedAndLicenseIncludes(ParamArray features As Features()) As Boolean
        Return IsRibbonActivated AndAlso FeatureManager.GetInstance().IsFeatureActive(features)
    End Function

    Public Function UserIsAdminOrIntegrator(control As IRibbonControl) As Boolean
        Return FeatureManager.GetInstance().IsAdminOrIntegrator()
    End Function

    Public Function UserIsIntegrator(control As IRibbonControl) As Boolean
        Return RibbonActivatedAndLicenseIncludes(Features.Integrator)
    End Function

    Public Function IsPreviewModeOrIntegrator(control As IRibbonControl) As Boolean
        ' AndAlso binds tighter than OrElse, so this means integrator, or else activated and in
        ' preview mode.
        Return UserIsIntegrator(control) OrElse
                IsRibbonActivated AndAlso LocalSettings.SystemState.Instance.IsPreviewMode
    End Function

    ''' <summary>
    ''' Admin when in preview mode or integrator
    ''' </summary>
    Public Function IsAdminWithPreviewModeOrIntegrator(control As IRibbonControl) As Boolean
        ' Same shape: integrator, or else activated admin in preview mode. UserIsAdmin itself also
        ' requires activation and Branding.
        Return UserIsIntegrator(control) OrElse
                IsRibbonActivated AndAlso UserIsAdmin(control) AndAlso LocalSettings.SystemState.Instance.IsPreviewMode
    End Function

    Public Function UserIsIntegratorOrDebug(control As IRibbonControl) As Boolean
        ' A debug environment passes this check even without activation or an Integrator license.
        Return RibbonActivatedAndLicenseIncludes(Features.Integrator) OrElse EnvironmentDetector.Debug
    End Function

    Public Function UserIsFromPyramidAndHasEnabledTranslator(control As IRibbonControl) As Boolean
        Return IsRibbonActivated AndAlso FeatureManager.UserIsFromPyramidAndHasEnabledTranslator()
    End Function

    Public Function UserIsFromPyramid(control As IRibbonControl) As Boolean
        Return IsRibbonActivated AndAlso FeatureManager.UserIsFromPyramid()
    End Function

    Public Function IsOfficeVersion2016OrAbove(control As IRibbonControl) As Boolean
        Return LorviLinAddIn.IsOfficeVersionEqualOrAbove(OfficeVersions.v2016)
    End Function

    Public Function DisplayCustomizationGroup(control As IRibbonControl) As Boolean
        ' The group appears only for an activated admin or integrator while template and style
        ' changes are still pending.
        Return IsRibbonActivated AndAlso UserIsAdminOrIntegrator(control) AndAlso TemplatesAndStylesChangeHandler.Instance.HasPendingTemplatesAndStylesChanges
    End Function

    Public Sub DeactivateRibbon()
        IsRibbonActivated = False
        TryInvalidateRibbon()
    End Sub

    ''' <summary>
    ''' Starts False for each instance, so every activation-gated callback refuses until
    ''' ActivateRibbon runs.
    ''' </summary>
    Protected IsRibbonActivated As Boolean

    Public Overridable Sub ActivateRibbon()
        IsRibbonActivated = True
        TryInvalidateRibbon()
    End Sub

    <DebuggerNonUserCode>
    Public Shared Sub TryInvalidateRibbon()
        Try
            Ribbon?.Invalidate()
        Catch
            ' ignore
        End Try
    End Sub

#End Region

End Class
End Namespace
