' Answers licensing questions: whether the given features are active (ParamArray lets callers name
' several), whether the user is an integrator or an admin, whether a license is present and
' activated, alone or with Excel link and branding, and where the ribbon tab goes by default.
Imports LorviLin.Engine.Config.TabPosition

Namespace Tools.Licensing
Public Interface IFeatureManager
    Function IsFeatureActive(ParamArray features As Features()) As Boolean
    Function IsIntegrator() As Boolean
    Function IsAdminOrIntegrator() As Boolean
    Function GetDefaultTabPositionInRibbon() As LorviLinTabPosition
    Function IsLorviLinAvailableInCurrentOfficeApp() As Boolean
    Function HasLicenseAndIsActivated() As Boolean
    Function HasLicenseAndIsActivatedWithExcelLinkAndBranding() As Boolean
End Interface
End Namespace
