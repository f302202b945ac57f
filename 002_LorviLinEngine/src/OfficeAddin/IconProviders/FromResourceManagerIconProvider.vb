Imports System.Drawing
Imports System.Resources

Namespace OfficeAddin.IconProviders
''' <summary>
''' Icon provider using a resource manager to provide icon resource
''' </summary>
Public Class FromResourceManagerIconProvider
    Implements IIconProvider

    Private ReadOnly _resourceManager As ResourceManager

    Sub New(resourceManager As ResourceManager)
        _resourceManager = resourceManager
    End Sub

    ''' <inheritdoc />
    Public Function GetIconOrNothing(name As String) As Icon Implements IIconProvider.GetIconOrNothing
        ' GetObject returns Nothing for an unknown name, which lets a fallback provider take over;
        ' a resource of another type fails the conversion to Icon.
        Return _resourceManager.GetObject(name)
    End Function

End Class
End Namespace
