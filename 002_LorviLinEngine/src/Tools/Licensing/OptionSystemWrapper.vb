' Exposes three of OptionSystem's shared role flags as instance properties behind IOptionSystem,
' so the role checks can be injected through LicensingModule's binding. Each getter forwards to
' OptionSystem on every access, without caching.
Namespace Tools.Licensing
    Public Class OptionSystemWrapper
        Implements IOptionSystem

        Public ReadOnly Property IsAdminOrIntegrator As Boolean Implements IOptionSystem.IsAdminOrIntegrator
            Get
                Return OptionSystem.IsAdminOrIntegrator
            End Get
        End Property

        Public ReadOnly Property IsAdminWithPreviewOrIntegrator As Boolean Implements IOptionSystem.IsAdminWithPreviewOrIntegrator
            Get
                Return OptionSystem.IsAdminWithPreviewOrIntegrator
            End Get
        End Property

        Public ReadOnly Property IsIntegrator As Boolean Implements IOptionSystem.IsIntegrator
            Get
                Return OptionSystem.IsIntegrator
            End Get
        End Property

    End Class
End Namespace
