Imports System.Xml.Linq
Imports Microsoft.Office.Core
Imports LorviLin.Engine.Excel.Commands
Imports LorviLin.Engine.Excel.Commands.BackgroundColor
Imports LorviLin.Engine.Excel.Commands.Borders
Imports LorviLin.Engine.Excel.Commands.Font
Imports LorviLin.Engine.Excel.Commands.Other
Imports LorviLin.Engine.Excel.MiseEnPage
Imports LorviLin.Engine.Excel.MiseEnPage.GalleryBorder
Imports LorviLin.Engine.ExcelExport
Imports LorviLin.Engine.ExcelToolbox.Charts
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Helpers
Imports LorviLin.Engine.ExcelToolbox.Operation
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.OfficeAddin.RibbonViewModels
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Stats.Tracking

Namespace OfficeAddin.ExcelAddIn
    ''' <summary>
    ''' The Excel ribbon (see LorviLinHostRibbon): its XML and a callback for each of its controls.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(True)>
    Public Class ExcelRibbon
        Inherits LorviLinHostRibbon

        Public Sub New(addIn As ILorviLinAddIn)
            MyBase.New(addIn, RibbonXml)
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
                            <group id="FormattingGroup" getLabel="GetControlLabel" getVisible="LicenseIncludesBrandingFeatures">
                                <button id="SmartFormatButton" image="SmartFormatButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="SmartFormatButton_Click"/>
                                <button id="FontCycleButton" image="FontCycleButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="FontCycleButton_Click"/>
                                <gallery id="FontsGallery" image="FontsGallery" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" columns="1" getItemCount="FontsGallery_ItemCount" getItemImage="FontsGallery_ItemImage" getItemWidth="FontsGallery_ItemWidth" getItemHeight="FontsGallery_ItemHeight" invalidateContentOnDrop="true" onAction="FontsGallery_Click">
                                    <button id="DefaultFontButton" image="DefaultFontButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="DefaultFontButton_Click"/>
                                </gallery>
                                <button id="BackgroundColorCycleButton" image="BackgroundColorCycleButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="BackgroundColorCycleButton_Click"/>
                                <gallery id="BackgroundColorGallery" image="BackgroundColorGallery" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" columns="1" getItemCount="BackgroundColorGallery_ItemCount" getItemImage="BackgroundColorGallery_ItemImage" getItemWidth="BackgroundColorGallery_ItemWidth" getItemHeight="BackgroundColorGallery_ItemHeight" invalidateContentOnDrop="true" onAction="BackgroundColorGallery_Click">
                                    <button id="NoFillButton" image="NoFillButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="NoFillButton_Click"/>
                                </gallery>
                                <button id="BordersCycleButton" image="BordersCycleButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="BordersCycleButton_Click"/>
                                <gallery id="BordersGallery" image="BordersGallery" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" columns="1" getItemCount="BordersGallery_ItemCount" getItemImage="BordersGallery_ItemImage" getItemWidth="BordersGallery_ItemWidth" getItemHeight="BordersGallery_ItemHeight" invalidateContentOnDrop="true" onAction="BordersGallery_Click">
                                    <button id="ResetBordersButton" image="ResetBordersButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="ResetBordersButton_Click"/>
                                </gallery>
                                <button id="NumberFormatCycleButton" image="NumberFormatCycleButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="NumberFormatCycleButton_Click"/>
                                <gallery id="NumberFormatsGallery" image="NumberFormatsGallery" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" columns="1" getItemCount="NumberFormatsGallery_ItemCount" getItemImage="NumberFormatsGallery_ItemImage" getItemScreentip="NumberFormatsGallery_ItemScreentip" getItemWidth="NumberFormatsGallery_ItemWidth" getItemHeight="NumberFormatsGallery_ItemHeight" invalidateContentOnDrop="true" onAction="NumberFormatsGallery_Click">
                                </gallery>
                                <button id="LineStyleCycleButton" image="LineStyleCycleButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="LineStyleCycleButton_Click"/>
                                <gallery id="LineStylesGallery" image="LineStylesGallery" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" columns="1" getItemCount="LineStylesGallery_ItemCount" getItemImage="LineStylesGallery_ItemImage" getItemScreentip="LineStylesGallery_ItemScreentip" getItemWidth="LineStylesGallery_ItemWidth" getItemHeight="LineStylesGallery_ItemHeight" invalidateContentOnDrop="true" onAction="LineStylesGallery_Click">
                                </gallery>
                            </group>
                            <group id="FormatGroup" getLabel="GetControlLabel" getVisible="LicenseIncludesBrandingFeatures">
                                <button id="RepeatLastCommandButton" image="RepeatLastCommandButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="RepeatLastCommandButton_Click"/>
                                <button id="AutocolorButton" image="AutocolorButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="AutocolorButton_Click"/>
                                <button id="UncolorButton" image="UncolorButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="UncolorButton_Click"/>
                                <button id="ThemeManagerButton" image="ThemeManagerButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="ThemeManagerButton_Click"/>
                            </group>
                            <group id="ModelingGroup" getLabel="GetControlLabel" getVisible="LicenseIncludesBrandingFeatures">
                                <button id="SmartTrackPrecedentsButton" image="SmartTrackPrecedentsButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="SmartTrackPrecedentsButton_Click"/>
                                <button id="SmartTrackDependentsButton" image="SmartTrackDependentsButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="SmartTrackDependentsButton_Click"/>
                                <button id="ExplorerPaneButton" image="ExplorerPaneButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="ExplorerPaneButton_Click"/>
                                <button id="InsertTocButton" image="InsertTocButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="InsertTocButton_Click"/>
                                <button id="CleanButton" image="CleanButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="CleanButton_Click"/>
                                <button id="PrepareButton" image="PrepareButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="PrepareButton_Click"/>
                                <button id="IfErrorButton" image="IfErrorButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="IfErrorButton_Click"/>
                                <button id="DivideButton" image="DivideButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="DivideButton_Click"/>
                                <button id="MultiplyButton" image="MultiplyButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="MultiplyButton_Click"/>
                                <button id="ChangeSignButton" image="ChangeSignButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="ChangeSignButton_Click"/>
                                <button id="UndoButton" image="UndoButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="UndoButton_Click"/>
                            </group>
                            <group id="CopyPasteGroup" getLabel="GetControlLabel" getVisible="LicenseIncludesBrandingFeatures">
                                <button id="PasteExactButton" image="PasteExactButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="PasteExactButton_Click"/>
                                <button id="PasteDuplicateButton" image="PasteDuplicateButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="PasteDuplicateButton_Click"/>
                                <button id="FastFillRightButton" image="FastFillRightButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="FastFillRightButton_Click"/>
                                <button id="FastFillDownButton" image="FastFillDownButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="FastFillDownButton_Click"/>
                                <button id="PasteRowHeightButton" image="PasteRowHeightButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="PasteRowHeightButton_Click"/>
                                <button id="PasteNumberFormatButton" image="PasteNumberFormatButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="PasteNumberFormatButton_Click"/>
                            </group>
                            <group id="ChartsGroup" getLabel="GetControlLabel" getVisible="LicenseIncludesBrandingFeatures">
                                <button id="StackedWaterfallButton" image="StackedWaterfallButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="StackedWaterfallButton_Click"/>
                                <button id="BridgeButton" image="BridgeButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="BridgeButton_Click"/>
                                <button id="MarimekkoButton" image="MarimekkoButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="MarimekkoButton_Click"/>
                                <button id="UpdateChartsButton" image="UpdateChartsButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="UpdateChartsButton_Click"/>
                                <button id="TotalLabelsButton" image="TotalLabelsButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="TotalLabelsButton_Click"/>
                                <button id="CagrButton" image="CagrButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="CagrButton_Click"/>
                                <button id="CagrTableButton" image="CagrTableButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="CagrTableButton_Click"/>
                                <button id="ChartLabelDesignerButton" image="ChartLabelDesignerButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="ChartLabelDesignerButton_Click"/>
                                <button id="ChartHelpButton" image="ChartHelpButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="ChartHelpButton_Click"/>
                            </group>
                            <group id="ExportGroup" getLabel="GetControlLabel" getVisible="LicenseIncludesExcelLink">
                                <button id="PowerPointExportButton" image="PowerPointExportButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="PowerPointExportButton_Click" getSize="LargeIfExcelLinkStandalone"/>
                                <button id="WordExportButton" image="WordExportButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="WordExportButton_Click" getSize="LargeIfExcelLinkStandalone"/>
                                <button id="AdvancedExportButton" image="AdvancedExportButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="AdvancedExportButton_Click"/>
                                <button id="GoToDestinationButton" image="GoToDestinationButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="GoToDestinationButton_Click"/>
                                <button id="HighlightLinksButton" image="HighlightLinksButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="HighlightLinksButton_Click"/>
                                <button id="SizingGuideButton" image="SizingGuideButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="SizingGuideButton_Click"/>
                                <button id="LinkInfoButton" image="LinkInfoButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="LinkInfoButton_Click"/>
                            </group>
                            <group id="SendGroup" getLabel="GetControlLabel" getVisible="LicenseIncludesBrandingFeatures">
                                <button id="SmartPrintButton" image="SmartPrintButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="SmartPrintButton_Click"/>
                                <button id="SendSelectionInBodyButton" image="SendSelectionInBodyButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="SendSelectionInBodyButton_Click"/>
                                <button id="SendSheetsOrSelectionButton" image="SendSheetsOrSelectionButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="SendSheetsOrSelectionButton_Click"/>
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
                                <button id="AnonymizeButton" image="AnonymizeButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="AnonymizeButton_Click"/>
                                <button id="ApplyFontNameButton" image="ApplyFontNameButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="ApplyFontNameButton_Click"/>
                                <button id="ChangeColorButton" image="ChangeColorButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="ChangeColorButton_Click"/>
                                <button id="CreateSampleDocumentButton" image="CreateSampleDocumentButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="CreateSampleDocumentButton_Click"/>
                                <button id="CopyChartColorButton" image="CopyChartColorButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="CopyChartColorButton_Click"/>
                                <button id="PasteChartColorButton" image="PasteChartColorButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="PasteChartColorButton_Click"/>
                                <button id="LockWorkbookButton" image="LockWorkbookButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="LockWorkbookButton_Click"/>
                                <button id="UnlockWorkbookButton" image="UnlockWorkbookButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="UnlockWorkbookButton_Click"/>
                                <button id="SmartPainterButton" image="SmartPainterButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="SmartPainterButton_Click"/>
                            </group>
                            <group id="DevFeaturesGroup"/>
                        </tab>
                    </tabs>
                </ribbon>
            </customUI>

        ''' <summary>The galleries' previews are made again at their next showing.</summary>
        Protected Overrides Sub ClearFormattingPreviewCaches()
            _fontsGallery = New GalleryFonts()
            _backgroundColorGallery = New GalleryBackgroundColor()
            _bordersGallery = New GalleryBorders()
            _numberFormatsGallery = Nothing
            _lineStyles = Nothing
            TryInvalidateRibbon()
        End Sub

#Region "Formatting commands and their galleries"

        Private _fontsGallery As New GalleryFonts()
        Private _backgroundColorGallery As New GalleryBackgroundColor()
        Private _bordersGallery As New GalleryBorders()
        Private _numberFormatsGallery As NumberFormats
        Private _lineStyles As List(Of LineStyleViewModel)

        Private Shared ReadOnly Property ActiveStyle As TableStyle
            Get
                Return StyleLibrary.GetInstance(False).ActiveStyle
            End Get
        End Property

        Private ReadOnly Property NumberFormatsGallery As NumberFormats
            Get
                If _numberFormatsGallery Is Nothing Then _numberFormatsGallery = New NumberFormats(Engine.Excel.Application, Threading.Thread.CurrentThread.CurrentCulture)
                Return _numberFormatsGallery
            End Get
        End Property

        ''' <summary>The active style's line styles, as the gallery shows them; made again when the gallery drops.</summary>
        Private ReadOnly Property LineStyles As List(Of LineStyleViewModel)
            Get
                If _lineStyles Is Nothing Then _lineStyles = ActiveStyle.LineStyleList.Select(Function(style) New LineStyleViewModel(style, Engine.Excel.CommandInvoker)).ToList()
                Return _lineStyles
            End Get
        End Property

        Private Shared Sub Invoke(command As IRepeatableLorviLinCommand)
            Engine.Excel.CommandInvoker.Invoke(command)
        End Sub

        Public Sub SmartFormatButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Invoke(New SmartFormatCommand(control.Id))
        End Sub

        Public Sub FontCycleButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Invoke(New CyclingFontCommand(control.Id))
        End Sub

        Public Sub DefaultFontButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Invoke(New DefaultFontCommand(control.Id))
        End Sub

        Public Function FontsGallery_ItemCount(control As IRibbonControl) As Integer
            _fontsGallery.Update()
            Return _fontsGallery.Count()
        End Function

        Public Function FontsGallery_ItemImage(control As IRibbonControl, index As Integer) As stdole.IPictureDisp
            Return _fontsGallery.GetImage(index)
        End Function

        Public Function FontsGallery_ItemWidth(control As IRibbonControl) As Integer
            Return _fontsGallery.ItemWidth
        End Function

        Public Function FontsGallery_ItemHeight(control As IRibbonControl) As Integer
            Return _fontsGallery.ItemHeight
        End Function

        Public Sub FontsGallery_Click(control As IRibbonControl, selectedId As String, selectedIndex As Integer)
            If IsRibbonActivated Then Invoke(New SpecificFontCommand(control.Id, ActiveStyle.GetFonts()(selectedIndex)))
        End Sub

        Public Sub BackgroundColorCycleButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Invoke(New CyclingBackgroundColorCommand(control.Id, StyleLibrary.GetInstance(False).GetInteriorColorList()))
        End Sub

        Public Sub NoFillButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Invoke(New NoFillBackgroundColorCommand(control.Id))
        End Sub

        Public Function BackgroundColorGallery_ItemCount(control As IRibbonControl) As Integer
            _backgroundColorGallery.Update()
            Return _backgroundColorGallery.Count()
        End Function

        Public Function BackgroundColorGallery_ItemImage(control As IRibbonControl, index As Integer) As stdole.IPictureDisp
            Return _backgroundColorGallery.GetImage(index)
        End Function

        Public Function BackgroundColorGallery_ItemWidth(control As IRibbonControl) As Integer
            Return _backgroundColorGallery.ItemWidth
        End Function

        Public Function BackgroundColorGallery_ItemHeight(control As IRibbonControl) As Integer
            Return _backgroundColorGallery.ItemHeight
        End Function

        Public Sub BackgroundColorGallery_Click(control As IRibbonControl, selectedId As String, selectedIndex As Integer)
            If IsRibbonActivated Then Invoke(New SpecificBackgroundColorCommand(control.Id, StyleLibrary.GetInstance(False).GetInteriorColorList()(selectedIndex)))
        End Sub

        Public Sub BordersCycleButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Invoke(New CyclingBordersCommand(control.Id))
        End Sub

        Public Sub ResetBordersButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Invoke(New ResetBordersCommands(control.Id))
        End Sub

        Public Function BordersGallery_ItemCount(control As IRibbonControl) As Integer
            _bordersGallery.Update()
            Return _bordersGallery.Count()
        End Function

        Public Function BordersGallery_ItemImage(control As IRibbonControl, index As Integer) As stdole.IPictureDisp
            Return _bordersGallery.GetImage(index)
        End Function

        Public Function BordersGallery_ItemWidth(control As IRibbonControl) As Integer
            Return _bordersGallery.ItemWidth
        End Function

        Public Function BordersGallery_ItemHeight(control As IRibbonControl) As Integer
            Return _bordersGallery.ItemHeight
        End Function

        Public Sub BordersGallery_Click(control As IRibbonControl, selectedId As String, selectedIndex As Integer)
            If IsRibbonActivated Then Invoke(New SpecificBordersCommand(control.Id, ActiveStyle.BorderFormatList(selectedIndex)))
        End Sub

        Public Sub NumberFormatCycleButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Invoke(New CyclingRangeFormatCommand(control.Id, ActiveStyle.NumFormatList, LorviLinActions.XLSNumberFormat, LorviLinActions.XLSNumberFormat))
        End Sub

        Public Function NumberFormatsGallery_ItemCount(control As IRibbonControl) As Integer
            NumberFormatsGallery.Update()
            Return NumberFormatsGallery.Count()
        End Function

        Public Function NumberFormatsGallery_ItemImage(control As IRibbonControl, index As Integer) As stdole.IPictureDisp
            Return NumberFormatsGallery.GetGalleryImage(index)
        End Function

        Public Function NumberFormatsGallery_ItemScreentip(control As IRibbonControl, index As Integer) As String
            Return NumberFormatsGallery.BuildTooltip(index)
        End Function

        Public Function NumberFormatsGallery_ItemWidth(control As IRibbonControl) As Integer
            Return NumberFormats.GalleryItemWidth
        End Function

        Public Function NumberFormatsGallery_ItemHeight(control As IRibbonControl) As Integer
            Return NumberFormats.GalleryItemHeight
        End Function

        Public Sub NumberFormatsGallery_Click(control As IRibbonControl, selectedId As String, selectedIndex As Integer)
            If IsRibbonActivated Then Invoke(New SpecificRangeFormatCommand(control.Id, ActiveStyle.NumFormatList(selectedIndex), LorviLinActions.XLSNumberFormatDropdown))
        End Sub

        Public Sub LineStyleCycleButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Invoke(New CyclingRangeLineStyleCommand(control.Id, ActiveStyle.LineStyleList, LorviLinActions.XlBorders))
        End Sub

        Public Function LineStylesGallery_ItemCount(control As IRibbonControl) As Integer
            _lineStyles = Nothing
            Return LineStyles.Count
        End Function

        Public Function LineStylesGallery_ItemImage(control As IRibbonControl, index As Integer) As stdole.IPictureDisp
            Return LineStyles(index).GetPreview()
        End Function

        Public Function LineStylesGallery_ItemScreentip(control As IRibbonControl, index As Integer) As String
            Return LineStyles(index).GetTip()
        End Function

        Public Function LineStylesGallery_ItemWidth(control As IRibbonControl) As Integer
            Return GalleryBorders.BitmapSize * 4
        End Function

        Public Function LineStylesGallery_ItemHeight(control As IRibbonControl) As Integer
            Return GalleryBorders.BitmapSize
        End Function

        Public Sub LineStylesGallery_Click(control As IRibbonControl, selectedId As String, selectedIndex As Integer)
            If IsRibbonActivated Then LineStyles(selectedIndex).ApplyToCurrentSelection(control.Id)
        End Sub

#End Region



        Public Sub RepeatLastCommandButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.CommandInvoker.RepeatLastExecutedCommand()
        End Sub

        Public Sub AutocolorButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.Autocolor(True)
        End Sub

        Public Sub UncolorButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.Autocolor(False)
        End Sub

        Public Sub ThemeManagerButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.OpenThemeManager()
        End Sub

        Public Sub SmartTrackPrecedentsButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.ToggleSmartTrack(True, False)
        End Sub

        Public Sub SmartTrackDependentsButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.ToggleSmartTrack(False, False)
        End Sub

        Public Sub ExplorerPaneButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.ShowExplorerPane()
        End Sub

        Public Sub InsertTocButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.InsertToc("Insert TOC", New WorkbookSaveHelper(NinjectKernel.Get(Of IUserPromptService)()))
        End Sub

        Public Sub CleanButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.DisplayCleanForm()
        End Sub

        Public Sub PrepareButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.DisplayPrepareForm()
        End Sub

        Public Sub IfErrorButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.TryToUseIfError()
        End Sub

        Public Sub DivideButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.TryOperation(OperationType.Division)
        End Sub

        Public Sub MultiplyButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.TryOperation(OperationType.Multiplication)
        End Sub

        Public Sub ChangeSignButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.TryOperation(OperationType.ChangeSign)
        End Sub

        Public Sub UndoButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.Undo()
        End Sub

        Public Sub PasteExactButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.PasteExact("Paste Exact")
        End Sub

        Public Sub PasteDuplicateButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.PasteDuplicate("Paste Duplicate")
        End Sub

        Public Sub FastFillRightButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.FastFillRight("Fast Fill Right")
        End Sub

        Public Sub FastFillDownButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.FastFillDown("Fast Fill Down")
        End Sub

        Public Sub PasteRowHeightButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.PasteRowHeight("Paste Row Height")
        End Sub

        Public Sub PasteNumberFormatButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.PasteNumberFormat("Paste Number Format")
        End Sub

        Public Sub StackedWaterfallButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.TryToCreateChart(ChartBuilderFactory.GetChartBuilder(Charting.ChartType.StackedWaterfall))
        End Sub

        Public Sub BridgeButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.TryToCreateChart(ChartBuilderFactory.GetChartBuilder(Charting.ChartType.Bridge))
        End Sub

        Public Sub MarimekkoButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.TryToCreateChart(ChartBuilderFactory.GetChartBuilder(Charting.ChartType.Marimekko))
        End Sub

        Public Sub UpdateChartsButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.TryToUpdateCharts()
        End Sub

        Public Sub TotalLabelsButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.TryToAddTotalDataLabelsToStackedChart()
        End Sub

        Public Sub CagrButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.TryToDisplayCagr()
        End Sub

        Public Sub CagrTableButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.TryToDisplayCagrTableForm()
        End Sub

        Public Sub ChartLabelDesignerButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.LaunchChartLabelDesigner()
        End Sub

        Public Sub ChartHelpButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.TryToLaunchChartHelpForm()
        End Sub

        Public Sub PowerPointExportButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.TryToExport(ExportDestination.Powerpoint, New ParametersForExport(New ExportOptions(False, False, True), False), "Export to PowerPoint")
        End Sub

        Public Sub WordExportButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.TryToExport(ExportDestination.Word, New ParametersForExport(New ExportOptions(False, False, True), False), "Export to Word")
        End Sub

        Public Sub AdvancedExportButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.OpenAdvancedExportWindow()
        End Sub

        Public Sub GoToDestinationButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.TryToGoToDestination()
        End Sub

        Public Sub HighlightLinksButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.ShowOrHideLinksHighlight()
        End Sub

        Public Sub SizingGuideButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.ShowOrHideSizingGuide()
        End Sub

        Public Sub LinkInfoButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.DisplayLinkInfo()
        End Sub

        Public Sub SmartPrintButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.TrySmartPrint()
        End Sub

        Public Sub SendSelectionInBodyButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.TrySendSelectionInBody()
        End Sub

        Public Sub SendSheetsOrSelectionButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.TrySendSheetsOrSelection()
        End Sub

        Public Sub AnonymizeButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.AnonymizeWorkbook()
        End Sub

        Public Sub ApplyFontNameButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.ApplyFontNameInWorkbook()
        End Sub

        Public Sub ChangeColorButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.DisplayChangeColorInWorkbook()
        End Sub

        Public Sub CreateSampleDocumentButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.CreateSampleDocument()
        End Sub

        Public Sub CopyChartColorButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.CopyChartColor()
        End Sub

        Public Sub PasteChartColorButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.PasteChartColor()
        End Sub

        Public Sub LockWorkbookButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.LockWorkbook()
        End Sub

        Public Sub UnlockWorkbookButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.UnlockWorkbook()
        End Sub

        Public Sub SmartPainterButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Excel.DisplaySmartPainter()
        End Sub
    End Class
End Namespace
