Imports System.Xml.Linq
Imports Microsoft.Office.Core
Imports LorviLin.Engine.OfficeAddin.RibbonViewModels
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.WordToolbox.SmartCheck.UI
Imports LorviLin.Engine.WordToolbox.Template

Namespace OfficeAddin.WordAddIn
    ''' <summary>
    ''' The Word ribbon (see LorviLinHostRibbon): its XML and a callback for each of its controls.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(True)>
    Public Class WordRibbon
        Inherits LorviLinHostRibbon

        Public Sub New(addIn As ILorviLinAddIn)
            MyBase.New(addIn, RibbonXml)
            _AutoFillUserPanes = New WordPanePerWindowWrapper(Of AutoFillUserForm)(addIn.CustomTaskPanes)
            _AutoFillIntegratorPanes = New WordPanePerWindowWrapper(Of AutoFillIntegratorForm)(addIn.CustomTaskPanes)
            _SmartCheckPanes = New WordPanePerWindowWrapper(Of SmartCheckForm)(addIn.CustomTaskPanes)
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
                                <button id="TemplatesButton" image="TemplatesButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="TemplatesButton_Click"/>
                                <button id="SmartCheckButton" image="SmartCheckButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="SmartCheckButton_Click"/>
                                <button id="NumberToWordsButton" image="NumberToWordsButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="NumberToWordsButton_Click"/>
                            </group>
                            <group id="ExcelDataGroup" getLabel="GetControlLabel" getVisible="LicenseIncludesExcelLink">
                                <button id="UpdateButton" image="UpdateButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="UpdateButton_Click"/>
                                <button id="GoToSourceButton" image="GoToSourceButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="GoToSourceButton_Click"/>
                                <button id="ContentUpdaterButton" image="ContentUpdaterButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="ContentUpdaterButton_Click"/>
                                <button id="FindTheSourceButton" image="FindTheSourceButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="FindTheSourceButton_Click"/>
                            </group>
                            <group id="PowerBiGroup" getLabel="GetControlLabel" getVisible="LicenseIncludesPowerBiLink">
                                <button id="PowerBiImportButton" image="PowerBiImportButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="PowerBiImportButton_Click"/>
                                <button id="PowerBiUpdateButton" image="PowerBiUpdateButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" getEnabled="IsAddinRegistered" onAction="PowerBiUpdateButton_Click"/>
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
                                <button id="ChangeColorButton" image="ChangeColorButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="ChangeColorButton_Click"/>
                                <button id="TemplateEditionButton" image="TemplateEditionButton" getLabel="GetControlLabel" getScreentip="GetControlToolTip" getSupertip="GetControlSuperTip" onAction="TemplateEditionButton_Click"/>
                            </group>
                            <group id="DevFeaturesGroup"/>
                        </tab>
                    </tabs>
                </ribbon>
            </customUI>

        ''' <summary>The Word panes, one per document window, that the Templates, SmartCheck and template edition buttons open.</summary>
        Private ReadOnly Property AutoFillUserPanes As WordPanePerWindowWrapper(Of AutoFillUserForm)
        Private ReadOnly Property AutoFillIntegratorPanes As WordPanePerWindowWrapper(Of AutoFillIntegratorForm)
        Private ReadOnly Property SmartCheckPanes As WordPanePerWindowWrapper(Of SmartCheckForm)

        Public Sub TemplatesButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Word.OpenAndLoadAutoFillPanel(AutoFillUserPanes)
        End Sub

        Public Sub SmartCheckButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Word.TryToToggleSmartCheckTaskPane(SmartCheckPanes)
        End Sub

        Public Sub NumberToWordsButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Word.TryTransformNumberToWords()
        End Sub

        Public Sub UpdateButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Word.TryToUpdateData()
        End Sub

        Public Sub GoToSourceButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Word.TryGoToSourceIfUnique()
        End Sub

        Public Sub ContentUpdaterButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Word.TryLaunchContentUpdater()
        End Sub

        Public Sub FindTheSourceButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Word.TryLaunchFindTheSourceForm()
        End Sub

        Public Sub PowerBiImportButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Word.OpenImportWindow()
        End Sub

        Public Sub PowerBiUpdateButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Word.OpenPbiUpdatePane()
        End Sub

        Public Sub AnonymizeButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Word.AnonymizeDocument()
        End Sub

        Public Sub ChangeColorButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Word.DisplayChangeColor()
        End Sub

        Public Sub TemplateEditionButton_Click(control As IRibbonControl)
            If IsRibbonActivated Then Engine.Word.TryloadTemplateEditionForm(AutoFillIntegratorPanes, AutoFillUserPanes)
        End Sub
    End Class
End Namespace
