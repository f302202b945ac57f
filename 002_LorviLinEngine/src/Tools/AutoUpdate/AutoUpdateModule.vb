' Registers the auto-update services with Ninject. Each interface is mapped to its concrete finder
' or requester. WebUpdateFinder is bound to itself, so the kernel builds it by resolving its four
' constructor dependencies from these same bindings.
Imports LorviLin.Engine.Tools.AutoUpdate.Certificates
Imports LorviLin.Engine.Tools.AutoUpdate.WebUpdate

Namespace Tools.AutoUpdate

    Public Class AutoUpdateModule
        Inherits Ninject.Modules.NinjectModule

        Public Overrides Sub Load()
            Bind(Of ILorviLinCertificateFinder).To(Of LorviLinCertificateFinder)()
            Bind(Of IAutoUpdateCertificateFinder).To(Of AutoUpdateCertificateFinder)()
            Bind(Of IWebUpdateRequester).To(Of WebUpdateRequester)()
            Bind(Of IUserInfoFinder).To(Of UserInfoFinder)()
            Bind(Of IUpdateChannelFinder).To(Of UpdateChannelFinder)()
            Bind(Of WebUpdateFinder).ToSelf()
        End Sub

    End Class

End Namespace
