Imports System.Xml.Linq
Imports Microsoft.Office.Core
Imports LorviLin.Engine.OfficeAddin.RibbonViewModels
Imports LorviLin.Engine.PowerPoint.Templates.UI
Imports LorviLin.Engine.SearchBar
Imports LorviLin.Engine.Tools.NinjectHelpers

Namespace OfficeAddin.PowerPointAddIn
    ''' <summary>
    ''' The PowerPoint ribbon (see LorviLinHostRibbon): its XML and a callback for each of its controls.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(True)>
    Public Class PowerPointRibbon
        Inherits LorviLinHostRibbon

        ''' <summary>The search bar (Ctrl+Space) offers the features bound in the kernel: here the Library's Logos Finder.</summary>
        Public Sub New(addIn As ILorviLinAddIn)
            MyBase.New(addIn, RibbonXml)
            NinjectKernel.Kernel.Rebind(Of ISearchFeature)().ToMethod(Function(context) LibraryViewModel)
        End Sub

        ''' <summary>The ribbon XML before LorviLinRibbon adapts it.</summary>
        Public Shared ReadOnly Property RibbonXml As XElement =
            <customUI xmlns="http://schemas.microsoft.com/office/2009/07/customui" xmlns:LorviLin="Jalbera.LorviLin" onLoad="RibbonLoad" loadImage="GetButtonImages">
                <ribbon>
                    <tabs>
                        <tab idQ="LorviLin:Finance" getKeytip="GetLorviLinTabKeytip">
                            <group id="LicenseGroup" getLabel="GetControlLabel" getVisible="NotIsAddinRegistered">
                                <button id="GetLicenseButton" size="large" image="GetLicenseButton.Large" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="GetLicenseButton_Click"/>
                            </group>
                            <group id="ContentGroup" getLabel="GetControlLabel" getVisible="LicenseIncludesBrandingFeatures">
                                <button id="LibraryButton" image="LibraryButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="LibraryButton_Click"/>
                                <button id="SlideCheckButton" image="SlideCheckButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="SlideCheckButton_Click"/>
                                <button id="NewPresentationButton" image="NewPresentationButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="NewPresentationButton_Click"/>
                                <button id="ChangeLayoutButton" image="ChangeLayoutButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="ChangeLayoutButton_Click"/>
                                <button id="ApplyMasterFormatButton" image="ApplyMasterFormatButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="ApplyMasterFormatButton_Click"/>
                                <button id="AddFacingPageButton" image="AddFacingPageButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="AddFacingPageButton_Click"/>
                            </group>
                            <group id="CustomGroup" getLabel="GetControlLabel" getVisible="LicenseIncludesBrandingFeatures"/>
                            <group id="AgendaGroup" getLabel="GetControlLabel" getVisible="LicenseIncludesBrandingFeatures">
                                <button id="InsertSectionButton" image="InsertSectionButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="InsertSectionButton_Click"/>
                                <button id="InsertGlobalTocButton" image="InsertGlobalTocButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="InsertGlobalTocButton_Click"/>
                                <button id="RefreshTocButton" image="RefreshTocButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="RefreshTocButton_Click"/>
                                <button id="TocSettingsButton" image="TocSettingsButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="TocSettingsButton_Click"/>
                                <button id="ResumeTocEditionButton" image="ResumeTocEditionButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="ResumeTocEditionButton_Click"/>
                                <button id="OutlineButton" image="OutlineButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="OutlineButton_Click"/>
                                <button id="NewOutlineButton" image="NewOutlineButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="NewOutlineButton_Click"/>
                            </group>
                            <group id="ShapesGroup" getLabel="GetControlLabel" getVisible="LicenseIncludesBrandingFeatures">
                                <button id="ArrangeButton" image="ArrangeButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="ArrangeButton_Click"/>
                                <button id="SpreadHeightButton" image="SpreadHeightButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="SpreadHeightButton_Click"/>
                                <button id="SpreadWidthButton" image="SpreadWidthButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="SpreadWidthButton_Click"/>
                                <button id="SortTableButton" image="SortTableButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="SortTableButton_Click"/>
                                <button id="SmartPainterButton" image="SmartPainterButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="SmartPainterButton_Click"/>
                                <button id="ToggleFontButton" image="ToggleFontButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="ToggleFontButton_Click"/>
                                <button id="CrossReferencingButton" image="CrossReferencingButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="CrossReferencingButton_Click"/>
                            </group>
                            <group id="StudioGroup" getLabel="GetControlLabel" getVisible="LicenseIncludesBrandingFeatures">
                                <button id="FreezeButton" image="FreezeButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="FreezeButton_Click"/>
                                <button id="UnfreezeButton" image="UnfreezeButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="UnfreezeButton_Click"/>
                                <button id="UnlockSlideButton" image="UnlockSlideButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="UnlockSlideButton_Click"/>
                                <button id="SendShapesToSlideMaskButton" image="SendShapesToSlideMaskButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="SendShapesToSlideMaskButton_Click"/>
                                <button id="RestoreShapesIntoSlideButton" image="RestoreShapesIntoSlideButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="RestoreShapesIntoSlideButton_Click"/>
                            </group>
                            <group id="ExcelDataGroup" getLabel="GetControlLabel" getVisible="LicenseIncludesExcelLink">
                                <button id="UpdateButton" image="UpdateButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="UpdateButton_Click"/>
                                <button id="GoToSourceButton" image="GoToSourceButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="GoToSourceButton_Click"/>
                                <button id="ContentUpdaterButton" image="ContentUpdaterButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="ContentUpdaterButton_Click"/>
                                <button id="ExcelLinkInformationButton" image="ExcelLinkInformationButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="ExcelLinkInformationButton_Click"/>
                                <button id="ConvertFactSetLinksButton" image="ConvertFactSetLinksButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="ConvertFactSetLinksButton_Click"/>
                                <button id="DeleteFactSetConversionResultsButton" image="DeleteFactSetConversionResultsButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="DeleteFactSetConversionResultsButton_Click"/>
                            </group>
                            <group id="PowerBiGroup" getLabel="GetControlLabel" getVisible="LicenseIncludesPowerBiLink">
                                <button id="PowerBiImportButton" image="PowerBiImportButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="PowerBiImportButton_Click"/>
                                <button id="PowerBiUpdateButton" image="PowerBiUpdateButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="PowerBiUpdateButton_Click"/>
                            </group>
                            <group id="TombstoneGroup" getLabel="GetControlLabel" getVisible="LicenseIncludesBrandingFeatures">
                                <button id="TombstonePaneButton" image="TombstonePaneButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="TombstonePaneButton_Click"/>
                                <button id="InsertTombstoneIntoDatabaseButton" image="InsertTombstoneIntoDatabaseButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="InsertTombstoneIntoDatabaseButton_Click"/>
                                <button id="TombstoneDatabaseSettingsButton" image="TombstoneDatabaseSettingsButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="TombstoneDatabaseSettingsButton_Click"/>
                            </group>
                            <group id="FinalizeGroup" getLabel="GetControlLabel" getVisible="LicenseIncludesBrandingFeatures">
                                <button id="PrintVersionButton" image="PrintVersionButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="PrintVersionButton_Click"/>
                                <button id="SendButton" image="SendButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="SendButton_Click"/>
                                <button id="FinalizeButton" image="FinalizeButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="FinalizeButton_Click"/>
                                <button id="AnonymizeButton" image="AnonymizeButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="AnonymizeButton_Click"/>
                                <button id="TranslateButton" image="TranslateButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="TranslateButton_Click" getVisible="UserIsFromPyramidAndHasEnabledTranslator"/>
                                <button id="PresentationOptionsButton" image="PresentationOptionsButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="PresentationOptionsButton_Click"/>
                            </group>
                            <group id="HelpGroup" getLabel="GetControlLabel">
                                <button id="SettingsButton" image="SettingsButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="SettingsButton_Click"/>
                                <button id="HelpButton" image="HelpButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="HelpButton_Click"/>
                                <button id="WebinarsButton" image="WebinarsButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="WebinarsButton_Click"/>
                                <button id="TutorialsButton" image="TutorialsButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="TutorialsButton_Click"/>
                                <button id="FeedbackButton" image="FeedbackButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="FeedbackButton_Click"/>
                                <button id="UserGuidesButton" image="UserGuidesButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="UserGuidesButton_Click"/>
                                <button id="ContactSupportButton" image="ContactSupportButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="ContactSupportButton_Click"/>
                            </group>
                        </tab>
                        <tab idQ="LorviLin:Integrator" getVisible="UserIsAdminOrIntegrator">
                            <group id="CustomizationGroup"/>
                            <group id="IntegratorGroup" getLabel="GetControlLabel" getVisible="UserIsIntegrator">
                                <button id="ChangeColorButton" image="ChangeColorButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="ChangeColorButton_Click"/>
                                <button id="CopyThemeButton" image="CopyThemeButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="CopyThemeButton_Click"/>
                                <button id="GenerateStandardLayoutsButton" image="GenerateStandardLayoutsButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="GenerateStandardLayoutsButton_Click"/>
                                <button id="DeleteShapeStylesStorageButton" image="DeleteShapeStylesStorageButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="DeleteShapeStylesStorageButton_Click"/>
                                <button id="ShowTagsButton" image="ShowTagsButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="ShowTagsButton_Click"/>
                                <button id="InsertSerializedShapeButton" image="InsertSerializedShapeButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="InsertSerializedShapeButton_Click"/>
                                <button id="SerializeSelectedShapeButton" image="SerializeSelectedShapeButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="SerializeSelectedShapeButton_Click"/>
                                <button id="AddCustomColorsButton" image="AddCustomColorsButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="AddCustomColorsButton_Click"/>
                                <button id="InsertImagesFromFilesButton" image="InsertImagesFromFilesButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="InsertImagesFromFilesButton_Click"/>
                                <button id="InsertGuidesButton" image="InsertGuidesButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="InsertGuidesButton_Click"/>
                                <button id="InsertGifEverywhereButton" image="InsertGifEverywhereButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="InsertGifEverywhereButton_Click"/>
                                <button id="CopyTocOptionsButton" image="CopyTocOptionsButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="CopyTocOptionsButton_Click"/>
                                <button id="PasteTocOptionsButton" image="PasteTocOptionsButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="PasteTocOptionsButton_Click"/>
                                <button id="ZalderenConvertSlideButton" image="ZalderenConvertSlideButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="ZalderenConvertSlideButton_Click"/>
                            </group>
                            <group id="DevFeaturesGroup"/>
                        </tab>
                    </tabs>
                </ribbon>
            </customUI>

        Private ReadOnly _contentSourceControls As New List(Of RibbonControl)

        ''' <summary>A large button for each content source shown in the ribbon, in the content sources' group.</summary>
        Protected Overrides Sub AddCustomControls(ribbonDocument As XDocument)
            Dim contentSources As New ContentSourcesRibbon(_contentSourceControls, NameOf(ContentSourceButton_Click), NameOf(GetContentSourceScreenTip), NameOf(GetContentSourceSuperTip), NameOf(IsAddinRegistered))
            contentSources.AddButtons(ribbonDocument)
        End Sub

        ''' <summary>Opens the library on the content source's tab.</summary>
        Public Sub ContentSourceButton_Click(control As IRibbonControl)
            If Not IsRibbonActivated Then Return
            LibraryViewModel.ShowLibrary()
            ContentSourcesRibbon.FocusTab(control.Id)
        End Sub

        Public Function GetContentSourceScreenTip(control As IRibbonControl) As String
            Return ContentSourcesRibbon.GetContentSourceScreenTip(control.Id)
        End Function

        Public Function GetContentSourceSuperTip(control As IRibbonControl) As String
            Return ContentSourcesRibbon.GetContentSourceSuperTip(control.Id)
        End Function

        Public Function LicenseIncludesDynamicLibraries(control As IRibbonControl) As Boolean
            Return RibbonActivatedAndLicenseIncludes(Tools.Licensing.Features.DynamicLibraries)
        End Function

        ''' <summary>The Library button's view model, made at the first click (its factory comes from the kernel).</summary>
        Private ReadOnly Property LibraryViewModel As LibraryButtonViewModel
            Get
                If _libraryViewModel Is Nothing Then _libraryViewModel = New LibraryButtonViewModel(NinjectKernel.Get(Of SettingsViewModelFactory)())
                Return _libraryViewModel
            End Get
        End Property
        Private _libraryViewModel As LibraryButtonViewModel

        Public Sub LibraryButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then LibraryViewModel.LibraryV2Button_Click()
        End Sub

        Public Sub SlideCheckButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.SlideCheck()
        End Sub

        Public Sub NewPresentationButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.AddPresentationFromDefaultTemplate()
        End Sub

        Public Sub ChangeLayoutButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryChangeSlideLayout()
        End Sub

        Public Sub ApplyMasterFormatButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryApplyMasterFormat()
        End Sub

        Public Sub AddFacingPageButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryAddFacingPage()
        End Sub

        Public Sub InsertSectionButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryInsertSection()
        End Sub

        Public Sub InsertGlobalTocButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryInsertGlobalTocSlide()
        End Sub

        Public Sub RefreshTocButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryRefreshToc()
        End Sub

        Public Sub TocSettingsButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryOpenTocSettings()
        End Sub

        Public Sub ResumeTocEditionButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryResumeTocEdition()
        End Sub

        Public Sub OutlineButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryOpenOutline(LorviLinAddIn.CustomTaskPanes)
        End Sub

        Public Sub NewOutlineButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.ShowNewOutlinePane()
        End Sub

        Public Sub ArrangeButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryToShowArrangePane(LorviLinAddIn.CustomTaskPanes)
        End Sub

        Public Sub SpreadHeightButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TrySpreadHeight()
        End Sub

        Public Sub SpreadWidthButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TrySpreadWidth()
        End Sub

        Public Sub SortTableButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryToSortTable()
        End Sub

        Public Sub SmartPainterButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryLaunchSmartPainter()
        End Sub

        Public Sub ToggleFontButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.ToggleFont()
        End Sub

        Public Sub CrossReferencingButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.ShowCrossReferencing()
        End Sub

        Public Sub FreezeButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryToFreeze()
        End Sub

        Public Sub UnfreezeButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryToUnFreezeSelectedSlide()
        End Sub

        Public Sub UnlockSlideButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.UnlockSlide()
        End Sub

        Public Sub SendShapesToSlideMaskButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TrySendShapesToSlideMask()
        End Sub

        Public Sub RestoreShapesIntoSlideButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryRestoreShapesIntoSlide()
        End Sub

        Public Sub UpdateButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryToUpdateData()
        End Sub

        Public Sub GoToSourceButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryGoToSourceIfUnique()
        End Sub

        Public Sub ContentUpdaterButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryLaunchContentUpdater()
        End Sub

        Public Sub ExcelLinkInformationButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryOpenExcelLinkInformationWindow()
        End Sub

        Public Sub ConvertFactSetLinksButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryConvertFactSetLinks()
        End Sub

        Public Sub DeleteFactSetConversionResultsButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryDeleteFactSetConversionResults()
        End Sub

        Public Sub PowerBiImportButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.OpenImportWindow(IsRibbonActivated)
        End Sub

        Public Sub PowerBiUpdateButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.OpenPbiUpdatePane(IsRibbonActivated)
        End Sub

        Public Sub TombstonePaneButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryDisplayTombstonePane(LorviLinAddIn.CustomTaskPanes)
        End Sub

        Public Sub InsertTombstoneIntoDatabaseButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryInsertTombstoneIntoDatabase()
        End Sub

        Public Sub TombstoneDatabaseSettingsButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryEditTombstoneDatabaseSettings()
        End Sub

        Public Sub PrintVersionButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryGetPrintVersion()
        End Sub

        Public Sub SendButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.OpenSendWindow()
        End Sub

        Public Sub FinalizeButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.OpenFinalizeWindow()
        End Sub

        Public Sub AnonymizeButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.AnonymizePresentation()
        End Sub

        Public Sub TranslateButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.Translate()
        End Sub

        Public Sub PresentationOptionsButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.OpenPresentationOptionsPane()
        End Sub

        Public Sub ChangeColorButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.DisplayChangeColor()
        End Sub

        Public Sub CopyThemeButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.CopyThemeAcrossPresentations()
        End Sub

        Public Sub GenerateStandardLayoutsButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.GenerateStandardLayouts()
        End Sub

        Public Sub DeleteShapeStylesStorageButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.DeleteShapeStylesStorageShapes()
        End Sub

        Public Sub ShowTagsButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.ShowTags()
        End Sub

        Public Sub InsertSerializedShapeButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.InsertSerializedShape()
        End Sub

        Public Sub SerializeSelectedShapeButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.SerializeSelectedShape()
        End Sub

        Public Sub AddCustomColorsButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.AddCustomColors()
        End Sub

        Public Sub InsertImagesFromFilesButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.InsertImagesFromFiles()
        End Sub

        Public Sub InsertGuidesButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.DisplayInsertGuidesWindow()
        End Sub

        Public Sub InsertGifEverywhereButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.TryInsertGifEverywhere()
        End Sub

        Public Sub CopyTocOptionsButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.CopyTocOptions()
        End Sub

        Public Sub PasteTocOptionsButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.PasteTocOptions()
        End Sub

        Public Sub ZalderenConvertSlideButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.PowerPoint.ZalderenConvertSlide()
        End Sub
    End Class
End Namespace
