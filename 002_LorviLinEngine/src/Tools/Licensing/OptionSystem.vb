' Groups licensing options into three lists and answers whether options are active in the current
' license. All options come in a fixed order: special licenses, then user options, then server or
' license options. Each activity check fetches the license again through
' LicensingSystem.GetLicense(False). The combined properties add the preview-mode flag from the
' system state.
Namespace Tools.Licensing
Public Class OptionSystem
    Public Shared ReadOnly Property ServerOrLicenseOptions As List(Of LicensingOptions) = New List(Of LicensingOptions) From {
        LicensingOptions.AllUserLicense,
        LicensingOptions.DeactivateCentralizedRepoManagement,
        LicensingOptions.DeactivateLorviLinRemoteDeactivation,
        LicensingOptions.DeactivateUsageStats,
        LicensingOptions.Trial,
        LicensingOptions.UserLockedLicense
    }

    Public Shared ReadOnly Property UserOptions As List(Of LicensingOptions) = New List(Of LicensingOptions) From {
        LicensingOptions.Admin,
        LicensingOptions.DynamicLibraries,
        LicensingOptions.ExcelModelingTools,
        LicensingOptions.FacingPages,
        LicensingOptions.Freezer,
        LicensingOptions.Integrator,
        LicensingOptions.PowerBiFeatures,
        LicensingOptions.ProposalWizard,
        LicensingOptions.ReportGenerator,
        LicensingOptions.SmartIllustrator,
        LicensingOptions.TableSorter,
        LicensingOptions.Tombstones,
        LicensingOptions.LorviLinLegal,
        LicensingOptions.LogoFinder
    }

    Public Shared ReadOnly Property SpecialLicenses As List(Of LicensingOptions) = New List(Of LicensingOptions) From {
        LicensingOptions.LorviLinBranding,
        LicensingOptions.BrandingLicense,
        LicensingOptions.LorviLinOne,
        LicensingOptions.PbiStandloneLicense,
        LicensingOptions.ProductivityLicense
    }

    Public Shared Function EnumerateActiveOptionsInOrder() As IEnumerable(Of LicensingOptions)
        ' The result is lazy, and each enumeration checks every option against the license.
        Return EnumerateAllOptionsInOrder().Where(Function(feature) IsOptionActive(feature))
    End Function

    Public Shared Function EnumerateAllOptionsInOrder() As IEnumerable(Of LicensingOptions)
        Return SpecialLicenses.Concat(UserOptions).Concat(ServerOrLicenseOptions)
    End Function

    ''' <summary>
    ''' With no license the answer is False; with no arguments it is True; otherwise every listed
    ''' option must be active.
    ''' </summary>
    Public Shared ReadOnly Property IsOptionActive(ParamArray licensingOptions As LicensingOptions()) As Boolean
        Get
            Dim license As CryptoLicenseWrapper = LicensingSystem.GetLicense(False)

            ' No license
            If license Is Nothing Then
                Return False
            End If

            ' No argument
            If Not licensingOptions.Any() Then
                ' For example, IsOptionActive() with no arguments gives True when a license
                ' exists, but False without one, because the license check comes first.
                Return True
            End If

            Return licensingOptions.All(Function(licensingOption) license.IsOptionActive(licensingOption))
        End Get
    End Property

    Public Shared ReadOnly Property IsAdmin As Boolean
        Get
            Return IsOptionActive(LicensingOptions.Admin)
        End Get
    End Property

    Public Shared ReadOnly Property IsIntegrator As Boolean
        Get
            Return IsOptionActive(LicensingOptions.Integrator)
        End Get
    End Property

    Public Shared ReadOnly Property IsAdminOrIntegrator As Boolean
        Get
            Return IsAdmin OrElse IsIntegrator
        End Get
    End Property

    Public Shared ReadOnly Property IsPreviewModeOrIntegrator As Boolean
        Get
            ' Preview mode alone is enough here, whereas IsAdminWithPreviewOrIntegrator also
            ' requires Admin.
            Return IsIntegrator OrElse Config.LocalSettings.SystemState.Instance.IsPreviewMode
        End Get
    End Property

    Public Shared ReadOnly Property IsAdminWithPreviewOrIntegrator As Boolean
        Get
            Return IsIntegrator OrElse (IsAdmin AndAlso Config.LocalSettings.SystemState.Instance.IsPreviewMode)
        End Get
    End Property

    Public Shared ReadOnly Property IsTrial As Boolean
        Get
            Return IsOptionActive(LicensingOptions.Trial)
        End Get
    End Property
End Class

End Namespace
