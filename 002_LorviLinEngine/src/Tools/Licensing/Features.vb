' Licensed features that IFeatureManager.IsFeatureActive can be asked about. Members take implicit
' values counting up from 0, so reordering them changes their values.
Namespace Tools.Licensing
Public Enum Features
    Branding
    ExcelLink
    PowerBiLink
    Modelling
    ProposalWizard
    DynamicLibraries
    Administrator
    Integrator
    LogoFinder
    Freezer
    TableSorter
    FacingPages
    Tombstones
    ReportGenerator
End Enum
End Namespace
