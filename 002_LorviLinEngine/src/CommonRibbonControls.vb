' Declares the developer-feature ribbon controls: a dev features group, a design system button, an
' endpoints menu with buttons for several server environments and maintenance actions, a dev
' release dropdown and a garbage collector button. Each control takes its identifier from the name
' of its own field via NameOf, so renaming a field also changes that control's identifier.
Imports LorviLin.Engine.OfficeAddin

Public Class CommonRibbonControls
    Inherits LorviLinRibbonControls


    ''' <summary>
    ''' Every field is ReadOnly and created with the instance, so each CommonRibbonControls object
    ''' holds its own RibbonControl objects.
    ''' </summary>
    Public ReadOnly DevFeaturesGroup As RibbonControl = New RibbonControl(NameOf(DevFeaturesGroup))
    Public ReadOnly DesignSystemButton As RibbonControl = New RibbonControl(NameOf(DesignSystemButton))

    ''' <summary>
    ''' The buttons from here through EndpointsResetToDefaultButton share the Endpoints prefix, but
    ''' this code sets no parent link to the menu. The grouping shows only in the names.
    ''' </summary>
    Public ReadOnly EndpointsMenu As RibbonControl = New RibbonControl(NameOf(EndpointsMenu))
    Public ReadOnly EndpointsProductionButton As RibbonControl = New RibbonControl(NameOf(EndpointsProductionButton))
    Public ReadOnly EndpointsProduction2Button As RibbonControl = New RibbonControl(NameOf(EndpointsProduction2Button))
    Public ReadOnly EndpointsTestingButton As RibbonControl = New RibbonControl(NameOf(EndpointsTestingButton))
    Public ReadOnly EndpointsDevelopButton As RibbonControl = New RibbonControl(NameOf(EndpointsDevelopButton))
    Public ReadOnly EndpointsLocalButton As RibbonControl = New RibbonControl(NameOf(EndpointsLocalButton))
    Public ReadOnly EndpointsCheckLicenseButton As RibbonControl = New RibbonControl(NameOf(EndpointsCheckLicenseButton))
    Public ReadOnly EndpointsDownloadAccountSettingsButton As RibbonControl = New RibbonControl(NameOf(EndpointsDownloadAccountSettingsButton))
    Public ReadOnly EndpointsSendStatsButton As RibbonControl = New RibbonControl(NameOf(EndpointsSendStatsButton))
    Public ReadOnly EndpointsResetToDefaultButton As RibbonControl = New RibbonControl(NameOf(EndpointsResetToDefaultButton))
    Public ReadOnly SwitchToDevReleaseDropdown As RibbonControl = New RibbonControl(NameOf(SwitchToDevReleaseDropdown))
    Public ReadOnly GarbageCollectorButton As RibbonControl = New RibbonControl(NameOf(GarbageCollectorButton))

End Class
