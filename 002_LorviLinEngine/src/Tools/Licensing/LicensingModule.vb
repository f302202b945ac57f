' Registers the licensing services with Ninject and offers shared helpers that resolve some of
' them from NinjectKernel. The license store and the licensing system are singletons, so every
' resolution shares one instance. The other bindings use Ninject's default transient scope and
' yield a new object on each request.
Imports Ninject
Imports Ninject.Modules
Imports LorviLin.Engine.Activation.Contracts
Imports LorviLin.Engine.Tools.Licensing.WebRequests
Imports LorviLin.Engine.Tools.NinjectHelpers

Namespace Tools.Licensing
    Public Class LicensingModule
        Inherits NinjectModule

        Public Overrides Sub Load()
            Bind(Of ILicenseStore)().To(Of LicenseStore).InSingletonScope
            Bind(Of ILicensingSystem)().To(Of LicensingSystem).InSingletonScope
            Bind(Of IUpdateLicenseEndpoint)().To(Of UpdateLicenseEndpoint)
            Bind(Of IRenewalReminderHelper)().To(Of RenewalReminderHelper)
            Bind(Of IPhonyEmailActivation)().To(Of PhonyEmailActivation)
            Bind(Of IFirstTimeAutomaticActivation)().To(Of FirstTimeAutomaticActivation)
            ' The lambda runs on every request, so each caller gets the UserCheckState that
            ' SystemState holds at that moment rather than a cached object.
            Bind(Of IUserDeactivationState)().ToMethod(Function() Config.LocalSettings.SystemState.Instance.UserCheckState)
            Bind(Of UpdateLicenseProcess)().ToSelf
            Bind(Of IOptionSystem)().To(Of OptionSystemWrapper)
        End Sub

        Public Shared Function GetUpdateLicenseProcess() As UpdateLicenseProcess
            Return NinjectKernel.[Get](Of UpdateLicenseProcess)()
        End Function

        Public Shared Function GetLicensingSystem() As ILicensingSystem
            Return NinjectKernel.[Get](Of ILicensingSystem)()
        End Function


        Public Shared Function GetFirstTimeAutomaticActivation() As IFirstTimeAutomaticActivation
            Return NinjectKernel.[Get](Of IFirstTimeAutomaticActivation)()
        End Function
    End Class
End Namespace
