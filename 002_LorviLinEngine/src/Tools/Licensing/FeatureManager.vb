Imports System.Security.Principal
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Constants
Imports LorviLin.Engine.IntegratorTools

Namespace Tools.Licensing

    ''' <summary>
    ''' Answers feature checks from a licence wrapper that may be Nothing. Every check reads the
    ''' wrapper passed to the constructor.
    ''' </summary>
    Public Class FeatureManager
        Implements IFeatureManager

        ''' <summary>
        ''' Used only when there is no licence and this is the first load. Branding and ExcelLink
        ''' are granted then, and every other feature is denied.
        ''' </summary>
        Private Shared ReadOnly FeaturesAvailableAtFirstLoad As Features() = {Features.Branding, Features.ExcelLink}
        Private ReadOnly _licenseOrNothing As ICryptoLicenseWrapper

        ''' <summary>
        ''' Reads the user setting on every access; the value is not cached.
        ''' </summary>
        Public Shared ReadOnly Property UseExcelLinkManager As Boolean
            Get
                Return Config.LocalSettings.UserSettings.Instance.ExcelLinkManagerReplacesUpdateAll
            End Get
        End Property

        Public Sub New(licenseOrNothing As ICryptoLicenseWrapper)
            Me._licenseOrNothing = licenseOrNothing
        End Sub

        ''' <summary>
        ''' True only if every requested feature is active. With no arguments, All returns True. All
        ''' stops at the first False, so an unsupported feature after an inactive one does not
        ''' throw.
        ''' </summary>
        Public Function IsFeatureActive(ParamArray features As Features()) As Boolean Implements IFeatureManager.IsFeatureActive
            Return features.All(AddressOf IsSingleFeatureActive)
        End Function

        ''' <summary>
        ''' Builds a new instance on each call, so it uses whatever licence
        ''' LicensingSystem.GetLicense returns at that moment.
        ''' </summary>
        Public Shared Function GetInstance() As IFeatureManager
            Return New FeatureManager(LicensingSystem.GetLicense())
        End Function

        Public Function IsIntegrator() As Boolean Implements IFeatureManager.IsIntegrator
            Return IsFeatureActive(Features.Integrator)
        End Function

        Public Function IsAdminOrIntegrator() As Boolean Implements IFeatureManager.IsAdminOrIntegrator
            Return IsIntegrator() OrElse
                   IsFeatureActive(Features.Administrator)
        End Function

        ''' <summary>
        ''' Gets the LorviLinStatus for ribbon tab by considering the license we owns and
        ''' </summary>
        ''' <returns>
        ''' Returns the LorviLinStatus <see cref="LorviLin.Engine.Config.TabPosition.LorviLinTabPosition"/> based on license
        ''' </returns>
        ''' <remarks>
        ''' Returns LorviLinTabPosition.First as Default value in case licenseOrNothing is Nothing 
        ''' </remarks>
        Public Function GetDefaultTabPositionInRibbon() As Config.TabPosition.LorviLinTabPosition Implements IFeatureManager.GetDefaultTabPositionInRibbon
            If _licenseOrNothing Is Nothing Then
                Return Config.TabPosition.LorviLinTabPosition.First
            End If

            ' LorviLin should be put in last position if user does not belong to
            ' any simple project/Light license, or when he has a Productivity licence.
            ' Otherwise, we put LorviLin at the first position for better visibility
            If (Not _licenseOrNothing(LicensingOptions.PbiStandloneLicense) AndAlso Not _licenseOrNothing(LicensingOptions.LorviLinOne)) OrElse
               _licenseOrNothing(LicensingOptions.ProductivityLicense) Then

                ' ProductivityLicense forces Last even when PbiStandloneLicense or LorviLinOne is
                ' also set.
                Return Config.TabPosition.LorviLinTabPosition.[Last]
            End If

            ' Reached only with PbiStandloneLicense or LorviLinOne and without
            ' ProductivityLicense.
            Return Config.TabPosition.LorviLinTabPosition.First
        End Function

        Public Function HasLicenseAndIsActivated() As Boolean Implements IFeatureManager.HasLicenseAndIsActivated
            Return LicensingSystem.HasLicenseAndIsActivated()
        End Function

        Public Function HasLicenseAndIsActivatedWithExcelLinkAndBranding() As Boolean Implements IFeatureManager.HasLicenseAndIsActivatedWithExcelLinkAndBranding
            ' The explicit Nothing check excludes the first-load grant. Without it,
            ' IsSingleFeatureActive would return True for Branding and ExcelLink when there is no
            ' licence.
            Return HasLicenseAndIsActivated() AndAlso
                   _licenseOrNothing IsNot Nothing AndAlso
                   IsFeatureActive(Features.Branding, Features.ExcelLink)
        End Function

        Public Function IsLorviLinAvailableInCurrentOfficeApp() As Boolean Implements IFeatureManager.IsLorviLinAvailableInCurrentOfficeApp
            Dim currentApp As OfficeAppType? = OfficeAppTypeFinder.CurrentAppType
            ' An undetected host app is treated as available.
            If currentApp Is Nothing Then Return True

            If currentApp = OfficeAppType.Excel OrElse
               currentApp = OfficeAppType.Word OrElse
               currentApp = OfficeAppType.PowerPoint Then
                Return True
            End If

            If currentApp = OfficeAppType.PowerBiDesktop Then
                ' In Power BI Desktop, only a PbiStandloneLicense holder gets False. With no
                ' licence the add-in is available.
                Return _licenseOrNothing Is Nothing OrElse Not _licenseOrNothing(LicensingOptions.PbiStandloneLicense)
            Else
                ' Any other OfficeAppType value throws instead of falling back to a default.
                Throw New NotSupportedException($"App type {currentApp} is not supported")
            End If
        End Function

        Public Shared Function UserIsFromPyramidAndHasEnabledTranslator() As Boolean
            Return UserIsFromPyramid() AndAlso Config.LocalSettings.UserSettings.Instance.EnableTranslator
        End Function

        ''' <summary>
        ''' Check if User has access to the search bar
        ''' </summary>
        ''' <returns>True if user is Integrator or belongs to ClientCode Pyramid </returns>
        ''' <remarks></remarks>
        Public Shared Function HasAccessToSearchBar() As Boolean
            Return UserIsFromPyramid() OrElse GetInstance().IsIntegrator()
        End Function

        ''' <summary>
        ''' Check if User belongs to Pyramid ClientCode
        ''' </summary>
        ''' <returns>True if user belongs to Pyramid Company</returns>
        Public Shared Function UserIsFromPyramid() As Boolean
            ' Any failure while reading or checking the client code is logged and returns False,
            ' so callers never receive the exception.
            Try
                Return Controller.AccountManagementController.IsPyramid(Config.ClientSettings.ClientSettingsHelper.GetClientCode())
            Catch ex As Exception
                Log.Error("Could not check user client code.", ex)
                Return False
            End Try
        End Function


        Private Function IsSingleFeatureActive(feature As Features) As Boolean
            ' With no licence the answer depends only on the first-load flag.
            If _licenseOrNothing Is Nothing Then
                If Config.LocalSettings.SystemState.Instance.IsLorviLinFirstLoad Then
                    Return FeaturesAvailableAtFirstLoad.Contains(feature)
                Else
                    Return False
                End If
            End If

            Select Case feature
                Case Features.PowerBiLink
                    Return (_licenseOrNothing(LicensingOptions.PbiStandloneLicense)) OrElse
                           (_licenseOrNothing(LicensingOptions.PowerBiFeatures)) OrElse
                           (_licenseOrNothing(LicensingOptions.ProductivityLicense))

                ' LorviLinBranding grants Branding only together with a bundle option.
                ' BrandingLicense grants it on its own.
                Case Features.Branding
                    Return (IsBundleLicense() AndAlso _licenseOrNothing(LicensingOptions.LorviLinBranding)) OrElse
                        _licenseOrNothing(LicensingOptions.BrandingLicense)

                ' AndAlso binds tighter than OrElse, so this reads as (bundle AndAlso LorviLinOne)
                ' OrElse Productivity. ProductivityLicense alone grants ExcelLink, and LorviLinOne
                ' counts only with a bundle option.
                Case Features.ExcelLink
                    ' The feature is available if user if bundle ExcelLink, or has a standalone LorviLinOne or is a Productivity user
                    Return (IsBundleLicense() AndAlso _licenseOrNothing(LicensingOptions.LorviLinOne) OrElse
                           _licenseOrNothing(LicensingOptions.ProductivityLicense))

                Case Features.Freezer
                    Return _licenseOrNothing(LicensingOptions.Freezer)

                Case Features.Modelling
                    Return _licenseOrNothing(LicensingOptions.ExcelModelingTools)

                Case Features.ProposalWizard
                    Return _licenseOrNothing(LicensingOptions.ProposalWizard)

                Case Features.DynamicLibraries
                    Return _licenseOrNothing(LicensingOptions.DynamicLibraries)

                Case Features.Administrator
                    Return _licenseOrNothing(LicensingOptions.Admin)

                Case Features.Integrator
                    Return _licenseOrNothing(LicensingOptions.Integrator)

                Case Features.TableSorter
                    Return _licenseOrNothing(LicensingOptions.TableSorter)

                Case Features.FacingPages
                    Return _licenseOrNothing(LicensingOptions.FacingPages)

                Case Features.Tombstones
                    Return _licenseOrNothing(LicensingOptions.Tombstones)

                Case Features.ReportGenerator
                    Return _licenseOrNothing(LicensingOptions.ReportGenerator)

                Case Features.LogoFinder
                    Return _licenseOrNothing(LicensingOptions.LogoFinder)

                ' A Features value with no Case here throws, so each new feature needs its own
                ' branch.
                Case Else
                    Throw New NotSupportedException($"{feature} is not supported.")
            End Select
        End Function

        ''' <summary>
        ''' A bundle means at least one of OptionSystem.SpecialLicenses is set. Returns False when
        ''' there is no licence.
        ''' </summary>
        Private Function IsBundleLicense() As Boolean
            Return _licenseOrNothing IsNot Nothing AndAlso OptionSystem.SpecialLicenses.Any(Function(o) _licenseOrNothing(o))
        End Function

    End Class
End Namespace
