Imports System.Resources
Imports LorviLin.Engine.OfficeAddin.IconProviders.Decorators

Namespace OfficeAddin.IconProviders
    ''' <summary>
    ''' Gives the ribbon the icon provider for a button size: the add-in's own resources first,
    ''' then the icons shared by every add-in (CommonResources). Icons are stored at the large
    ''' size; the small provider halves them.
    ''' </summary>
    Public Class IconProviderFactory
        Private ReadOnly _largeIconProvider As IIconProvider
        Private ReadOnly _smallIconProvider As IIconProvider

        ''' <param name="resourceManager">The host add-in's resources; Nothing uses the shared icons only.</param>
        Public Sub New(resourceManager As ResourceManager)
            Dim commonIcons As IIconProvider = New CommonResourcesIconProvider()
            _largeIconProvider = If(resourceManager Is Nothing,
                                    commonIcons,
                                    New WithFallbackProviderDecorator(New FromResourceManagerIconProvider(resourceManager), commonIcons))
            _smallIconProvider = New SmallIconProviderDecorator(_largeIconProvider)
        End Sub

        Public Function GetIconProvider(isLargeIcon As Boolean) As IIconProvider
            Return If(isLargeIcon, _largeIconProvider, _smallIconProvider)
        End Function
    End Class
End Namespace
