Imports System.Drawing

Namespace OfficeAddin.IconProviders.Decorators
''' <summary>
''' Decorator having a size reduced by two comparing to the one created by the decorated provider
''' </summary>
Public Class SmallIconProviderDecorator
    Implements IIconProvider

    Private ReadOnly _iconProvider As IIconProvider

    Sub New(iconProvider As IIconProvider)
        _iconProvider = iconProvider
    End Sub

    ''' <inheritdoc />
    Public Function GetIconOrNothing(name As String) As Icon Implements IIconProvider.GetIconOrNothing
        Dim wrappedIcon As Icon = _iconProvider.GetIconOrNothing(name)
        ' Width and height are halved, e.g. 32 by 32 becomes 16 by 16; CInt rounds halves to even,
        ' so 33 gives 16.
        Return New Icon(wrappedIcon, CInt(wrappedIcon.Width / 2.0), CInt(wrappedIcon.Height / 2.0))
    End Function
End Class
End Namespace
