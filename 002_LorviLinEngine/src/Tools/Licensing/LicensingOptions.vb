Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace Tools.Licensing
''' <summary>
''' <list type="table">
''' <listheader>
''' <LicensingManagement>Flag that determine activation or desactivatio of LorviLin</LicensingManagement>
''' <PowerShellLibraryManagement>Flags that determine if the license gives access to some feature, only used by PowerShell version of LorviLin</PowerShellLibraryManagement>
''' <PremiumFeatures>Flags that determine if the license gives access to some feature, only used by GUI versions of LorviLin</PremiumFeatures>
''' </listheader>
''' <item><term>Admin</term> <description>Allow to deactivate LorviLin and create licence file</description></item>
''' <item><term>Integrator</term> <description>Integrator Button in ribbon tab</description></item>
''' <item><term>Report Generator</term> <description>(deprecated) Report Generator button in ribbon tab</description></item>
''' <item><term>Freezer</term> <description>Adds a "Background image Freeze" button in the slide format ribbon tab</description></item>
''' <item><term>TableSorter</term> <description>(deprecated) One feature from Powerpoint check</description></item>
''' <item><term>FacingPages</term> <description>Facing Pages button in ribbon tab</description></item>
''' <item><term>ExcelModelingTools</term> <description>Modeling tab in ribbon</description></item>
''' <item><term>LorviLinLegal</term> <description>(deprecated) Legal[department] button in ribbon tab</description></item>
''' <item><term>NoStat</term> <description>(deprecated) A window opens at the beginning to choose if user would send stats or not</description></item>
''' <item><term>DeactivateRepositoryManagement</term> <description>(deprecated) Button in the Library Tab to gain access to the central repository management</description></item>
''' <item><term>IgnoreDeactivate</term> <description>(deprecated) Ignores deactivate from server</description></item>
''' <item><term>Tombstones</term> <description>Button in the Library Tab to open Tombstone manager (component only)</description></item>
''' <item><term>SmartIllustrator</term> <description>(deprecated) Allow access in the convert ribbon menu to the Smart illustrator</description></item>
''' <item><term>PowerBiFeatures</term> <description>Gives access to the Power BI onboarding and configuration screens</description></item>
''' <item><term>ProposalWizard</term> <description>Proposals tab visible under the toggle button</description></item>
''' <item><term>DynamicLibraries</term> <description>Gives access to dynamic libraries in added libraries and repository</description></item>
''' <item><term>BrandingLicense</term> <description>LorviLin Essentials licence key</description></item>
''' <item><term>LorviLin for Power BI</term> <description>LorviLin for Power BI stand alone licence key</description></item>
''' <item><term>ProductivityLicense</term> <description>LorviLin Links licence key</description></item>
''' <item><term>LogoFinder</term> <description>Gives access to LorviLin Logo Finder plugin</description></item>
''' </list>
''' </summary>
<XmlType("Features")>
Public Enum LicensingOptions
    'LicensingManagement
    <Description("Admin")> Admin = 4
    'PowerShellLibraryManagement
    'LorviLinFeaturesManagement
    <Description("Integrator")> Integrator = 5
    ''' <summary>
    ''' Values are set explicitly and are not contiguous: 14, 24, 30 and 31 are unused. Code that
    ''' converts to or from Integer depends on these exact numbers, so never renumber a member or
    ''' reuse a gap for a new meaning. XmlSerializer writes enum members by name under the Features
    ''' type name, so renaming a member also changes its XML form.
    ''' </summary>
    <Description("Report Generator (deprecated)")> ReportGenerator = 6
    <Description("Freezer")> Freezer = 7
    <Description("Table Sorter")> TableSorter = 8
    ''' <summary>
    ''' AllUserLicense (9) and UserLockedLicense (13) are separate options, each tested on its own
    ''' through ICryptoLicenseWrapper.
    ''' </summary>
    <Description("All User License")> AllUserLicense = 9
    ''' <summary>
    ''' The member name differs from its Description text. Code uses the name, while the Description
    ''' is only display text.
    ''' </summary>
    <Description("LorviLin Excel Link")> LorviLinOne = 10
    <Description("Facing Pages")> FacingPages = 11
    <Description("Excel Modeling Tools")> ExcelModelingTools = 12
    <Description("User Locked License")> UserLockedLicense = 13
    ''' <summary>
    ''' Deprecated entries stay in the enum so their numbers remain taken and old values still
    ''' resolve.
    ''' </summary>
    <Description("LorviLin Legal (deprecated)")> LorviLinLegal = 15
    <Description("Trial")> Trial = 16
    <Description("Deactivate Usage Stats (deprecated)")> DeactivateUsageStats = 17
    <Description("Deactivate Centralized Repo Management")> DeactivateCentralizedRepoManagement = 18
    <Description("Deactivate LorviLin Remote Deactivation (deprecated)")> DeactivateLorviLinRemoteDeactivation = 19
    <Description("Tombstones")> Tombstones = 20
    ''' <summary>
    ''' LorviLinBranding (21) is a different option from BrandingLicense (27). Neither is
    ''' Features.Branding.
    ''' </summary>
    <Description("Branding Option (deprecated)")> LorviLinBranding = 21
    'PremiumFeatures
    <Description("Smart Illustrator (deprecated)")> SmartIllustrator = 22
    <Description("Power BI Features")> PowerBiFeatures = 23
    'DistributionDependantDisablingUpdate
    <Description("Proposal Wizard")> ProposalWizard = 25
    <Description("Dynamic Libraries")> DynamicLibraries = 26
    ''' <summary>
    ''' The three licence-key options, 27 to 29, are consecutive. Their Description texts are
    ''' product names shown to users.
    ''' </summary>
    <Description("LorviLin Essentials")> BrandingLicense = 27
    <Description("LorviLin for Power BI")> PbiStandloneLicense = 28
    <Description("LorviLin Links")> ProductivityLicense = 29
    ''' <summary>
    ''' Set to 32, skipping 30 and 31.
    ''' </summary>
    <Description("Logo Finder")> LogoFinder = 32

End Enum

End Namespace
