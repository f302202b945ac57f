Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions.PowerPoint

    Public Module PpBulletTypeExtensions

        ''' <summary>
        ''' Indicates whether a PpBulletType is bulleted.
        ''' </summary>
        ''' <param name="bulletType">The bullet type.</param>
        ''' <returns>True if the bullet type is bulleted, otherwise false.</returns>
        <System.Runtime.CompilerServices.Extension>
        Public Function IsBulleted(bulletType As PpBulletType) As Boolean
            ' Numbered, mixed and no-bullet types all return False; only picture and plain
            ' unnumbered bullets count.
            Return bulletType = PpBulletType.ppBulletPicture OrElse bulletType = PpBulletType.ppBulletUnnumbered
        End Function
    End Module
End Namespace
