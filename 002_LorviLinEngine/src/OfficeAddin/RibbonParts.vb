Namespace My.Resources
    ''' <summary>
    ''' The ribbon parts every host's ribbon takes in (LorviLinRibbon.EditRibbonXMLDynamically): the
    ''' integrator's customization group and the developers' group. Each replaces the placeholder of
    ''' its id on the Integrator tab; the callbacks they name are LorviLinRibbon's.
    ''' </summary>
    Friend Module RibbonParts
        Friend ReadOnly Property CustomizationRibbonPart As String
            Get
                Return <group id="CustomizationGroup" getLabel="GetControlLabel" getVisible="UserIsIntegrator">
                           <dynamicMenu id="CustomizationMenu" getLabel="GetCurrentCustomizationLabel" getScreentip="GetCurrentCustomizationToolTip" getContent="GetCustomizationMenu"/>
                           <labelControl id="CurrentClientCode" getLabel="GetCurrentClientCode"/>
                           <button id="CustomizationSaveButton" getLabel="GetControlLabel" getVisible="DisplayCustomizationGroup" onAction="OnCustomizationSaveAction"/>
                           <button id="CustomizationDiscardButton" getLabel="GetControlLabel" getVisible="DisplayCustomizationGroup" onAction="OnCustomizationDiscardAction"/>
                           <button id="CloudCustomizationSwitchButton" getLabel="GetControlLabel" onAction="OnCloudCustomizationSwitch"/>
                           <button id="DownloadCloudCustomizationButton" getLabel="GetControlLabel" onAction="DownloadCloudCustomizationButton_Click"/>
                           <toggleButton id="UseDefaultCustomizationFolderButton" getLabel="GetControlLabel" getPressed="IsDefaultCustomizationUsed" onAction="UseDefaultCustomizationFolderButton_Click"/>
                           <toggleButton id="UseConfiguredCustomizationFolderButton" getLabel="GetControlLabel" getPressed="IsDesktopCustomizationUsed" onAction="UseConfiguredCustomizationFolderButton_Click"/>
                           <dynamicMenu id="ProductionVersionsMenu" getLabel="GetCurrentVersionLabel" getContent="GetProductionVersionsMenu"/>
                           <button id="GenerateSetupButton" getLabel="GetControlLabel" onAction="GenerateSetupButton_Click"/>
                       </group>.ToString()
            End Get
        End Property

        Friend ReadOnly Property DevRibbonPart As String
            Get
                Return <group id="DevFeaturesGroup" getLabel="GetControlLabel" getVisible="UserIsIntegratorOrDebug">
                           <button id="DesignSystemButton" getLabel="GetControlLabel" onAction="DesignSystemButton_Click"/>
                           <menu id="EndpointsMenu" getLabel="GetControlLabel">
                               <toggleButton id="EndpointsProductionButton" getLabel="GetControlLabel" getPressed="EndpointsButton_Pressed" onAction="EndpointsButton_Click"/>
                               <toggleButton id="EndpointsProduction2Button" getLabel="GetControlLabel" getPressed="EndpointsButton_Pressed" onAction="EndpointsButton_Click"/>
                               <toggleButton id="EndpointsTestingButton" getLabel="GetControlLabel" getPressed="EndpointsButton_Pressed" onAction="EndpointsButton_Click"/>
                               <toggleButton id="EndpointsDevelopButton" getLabel="GetControlLabel" getPressed="EndpointsButton_Pressed" onAction="EndpointsButton_Click"/>
                               <toggleButton id="EndpointsLocalButton" getLabel="GetControlLabel" getPressed="EndpointsButton_Pressed" onAction="EndpointsButton_Click"/>
                               <toggleButton id="EndpointsCheckLicenseButton" getLabel="GetControlLabel" getPressed="EndpointsButton_Pressed" onAction="EndpointsButton_Click"/>
                               <toggleButton id="EndpointsDownloadAccountSettingsButton" getLabel="GetControlLabel" getPressed="EndpointsButton_Pressed" onAction="EndpointsButton_Click"/>
                               <toggleButton id="EndpointsSendStatsButton" getLabel="GetControlLabel" getPressed="EndpointsButton_Pressed" onAction="EndpointsButton_Click"/>
                               <button id="EndpointsCallAnAPIButton" getLabel="GetControlLabel" onAction="EndpointsCallAnAPIButton_Click"/>
                               <button id="EndpointsResetToDefaultButton" getLabel="GetControlLabel" onAction="EndpointsResetToDefaultButton_Click"/>
                           </menu>
                           <dynamicMenu id="SwitchToDevReleaseDropdown" getLabel="GetControlLabel" getContent="GetDevVersionsMenu"/>
                           <button id="GarbageCollectorButton" getLabel="GetControlLabel" onAction="GarbageCollectorButton_Click"/>
                           <button id="ClearCachesButton" getLabel="GetControlLabel" onAction="ClearCachesButton_Click"/>
                       </group>.ToString()
            End Get
        End Property
    End Module
End Namespace
