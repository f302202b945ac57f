Imports LorviLin.Common

Namespace OfficeAddin.IconProviders
''' <summary>
''' Icon provider using CommonResource to provide icon resource
''' </summary>
Public Class CommonResourcesIconProvider
    Implements IIconProvider

    ''' <inheritdoc />
    Public Function GetIconOrNothing(name As String) As Drawing.Icon Implements IIconProvider.GetIconOrNothing
        ' Looks the icon up by name in CommonResources.
        Return CommonResources.GetIconIfExistsOrNothing(name)
    End Function
End Class
End Namespace
