Imports Ninject
Imports Ninject.Planning.Strategies
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.ShortCuts

Namespace Tools.NinjectHelpers
    ''' <summary>
    ''' The engine's shared container. Built on first use with the engine, licensing, shortcut and
    ''' auto-update modules; every caller resolves its services through Get. A service the host
    ''' lacks (PowerPoint's application in Excel or Word) is injected as Nothing, as the factories
    ''' that take it expect. Services are injected through their constructors only (no member is
    ''' marked for injection), so their other methods are not looked over.
    ''' </summary>
    Public Module NinjectKernel
        Private ReadOnly LazyKernel As New Lazy(Of IKernel)(
            Function()
                Dim kernel As New StandardKernel(New NinjectSettings With {.AllowNullInjection = True}, New EngineModule(), New LicensingModule(), New ShortcutsModule(), New AutoUpdate.AutoUpdateModule())
                kernel.Components.Remove(Of IPlanningStrategy, MethodReflectionStrategy)()
                Return kernel
            End Function)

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
