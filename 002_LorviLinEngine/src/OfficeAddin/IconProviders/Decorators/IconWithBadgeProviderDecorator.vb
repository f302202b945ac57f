' Wraps another icon provider and returns its icon with a badge drawn on top, where the badge is
' fetched from that same wrapped provider under the name BADGE.
Namespace OfficeAddin.IconProviders.Decorators
''' <summary>
''' Decorator adding a badge over the icon obtained by the decorated provider
''' </summary>
Public Class IconWithBadgeProviderDecorator
    Implements IIconProvider

    Private ReadOnly _iconProvider As IIconProvider

    Sub New(iconProvider As IIconProvider)
        _iconProvider = iconProvider
    End Sub

    ''' <inheritdoc />
    Public Function GetIconOrNothing(name As String) As Drawing.Icon Implements IIconProvider.GetIconOrNothing
        Dim wrappedIconData = _iconProvider.GetIconOrNothing(name)
        Dim wrappedIconBitmap = wrappedIconData.ToBitmap()

        Dim badgeData As Drawing.Icon = _iconProvider.GetIconOrNothing("BADGE")
        Dim badgeBitmap = badgeData.ToBitmap()

        ' The canvas takes the wrapped icon's size, and both images are drawn unscaled at the
        ' origin, so a larger badge is clipped and a smaller one covers only the top-left corner.
        Dim iconWithBadgeBitmap = New Drawing.Bitmap(wrappedIconBitmap.Size.Width, wrappedIconBitmap.Size.Height)

        Using g = Drawing.Graphics.FromImage(iconWithBadgeBitmap)
            g.DrawImage(wrappedIconBitmap, Drawing.PointF.Empty)
            g.DrawImage(badgeBitmap, Drawing.PointF.Empty)
        End Using

        Return Drawing.Icon.FromHandle(iconWithBadgeBitmap.GetHicon())
    End Function
End Class
End Namespace
