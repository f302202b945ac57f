' Registers the shortcut services with Ninject by binding each interface to its implementation.
' The repository and keyboard hook are singletons, so every consumer shares one shortcut set and
' one hook instance.
Imports Ninject.Modules

Namespace Tools.ShortCuts
    Friend Class ShortcutsModule : Inherits NinjectModule
        Public Overrides Sub Load()
            Bind(Of IShortCutsInitializer).To(Of ShortCutsInitializer)()
            Bind(Of IShortCutsSerializer).To(Of ShortCutsSerializer)()
            Bind(Of ISerializedShortcutsLocator).To(Of SerializedShortcutsLocator)()
            Bind(Of IShortCutsDuplicateFinder).To(Of ShortCutsDuplicateFinder)()
            Bind(Of ILorviLinTabKeytipConfiguration).To(Of LorviLinTabKeytipConfiguration)()

            Bind(Of ShortCutsRepository).ToSelf().InSingletonScope()
            Bind(Of ShortCutsHook).ToSelf().InSingletonScope()
        End Sub
    End Class
End Namespace
