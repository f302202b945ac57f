Imports LorviLin.Engine.OfficeAddin.IconProviders.Decorators

Namespace OfficeAddin.IconProviders
Public Module IconProviderExtensions
    ''' <summary>
    ''' Wrap the icon provider in a Decorator including a fallback provider if the wrapped one doesn't find the requested icon
    ''' </summary>
    ''' <param name="iconProvider"></param>
    ''' <param name="fallbackIconProvider"></param>
    ''' <returns>An icon provider implementing the <see cref="WithFallbackProviderDecorator"/></returns>
    Public Function WithFallbackProvider(iconProvider As IIconProvider,
                                         fallbackIconProvider As IIconProvider) As IIconProvider
        ' This module function has no Extension attribute, so it is called as a plain function;
        ' iconProvider is always asked first.
        Return New WithFallbackProviderDecorator(iconProvider, fallbackIconProvider)
    End Function
End Module
End Namespace
