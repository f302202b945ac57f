Imports Ninject
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.ShortCuts

Namespace Tools.NinjectHelpers
    ''' <summary>
    ''' The engine's shared container. Built on first use with the engine, licensing, shortcut and
    ''' auto-update modules; every caller resolves its services through Get.
    ''' </summary>
    Public Module NinjectKernel
        Private ReadOnly LazyKernel As New Lazy(Of IKernel)(
            Function() New StandardKernel(New EngineModule(), New LicensingModule(), New ShortcutsModule(), New AutoUpdate.AutoUpdateModule()))

        Public ReadOnly Property Kernel As IKernel
            Get
                Return LazyKernel.Value
            End Get
        End Property

        Public Function [Get](Of T)() As T
            Return ResolutionExtensions.Get(Of T)(Kernel)
        End Function
    End Module
End Namespace
