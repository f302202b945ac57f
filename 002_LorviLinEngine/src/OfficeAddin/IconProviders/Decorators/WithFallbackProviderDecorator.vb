Namespace OfficeAddin.IconProviders.Decorators
''' <summary>
''' Decorator providing a fallback provider if the wrapped one doesn't find the requested resource
''' </summary>
Public Class WithFallbackProviderDecorator
    Implements IIconProvider

    Friend ReadOnly Property WrappedIconProvider As IIconProvider
    Friend ReadOnly Property FallbackIconProvider As IIconProvider

    Public Sub New(iconProvider As IIconProvider, fallbackProvider As IIconProvider)
        WrappedIconProvider = iconProvider
        FallbackIconProvider = fallbackProvider
    End Sub

    ''' <inheritdoc />
    Public Function GetIconOrNothing(name As String) As Drawing.Icon Implements IIconProvider.GetIconOrNothing
        ' The fallback is asked only when the wrapped provider returns Nothing.
        Return If(WrappedIconProvider.GetIconOrNothing(name),
                  FallbackIconProvider.GetIconOrNothing(name))
    End Function
End Class
End Namespace
