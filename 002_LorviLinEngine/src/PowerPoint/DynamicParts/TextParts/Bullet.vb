Imports PowerPointObject = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.DynamicParts.TextParts
    ''' <summary>
    ''' Represents a bullet.
    ''' </summary>
    ''' <remarks>
    ''' BulletFormat doesn't implement IDispose but inherits from ComObject. Thus the object has to be released manually by the developper.
    ''' <see cref="CopiedShapeHandler"/>, complete this class if you need to access other information from BulletFormat in the future.
    ''' </remarks>
    Public Class Bullet
        Private ReadOnly Property Character As Integer
        Private ReadOnly Property FontName As String
        Private ReadOnly Property Style As PowerPointObject.PpNumberedBulletStyle
        Private ReadOnly Property Type As PowerPointObject.PpBulletType

        ''' <summary>
        ''' The values are copied into properties, so the source BulletFormat is not read again
        ''' after construction.
        ''' </summary>
        Public Sub New(bulletFormat As PowerPointObject.BulletFormat)
            Me.Character = bulletFormat.Character
            Me.Style = bulletFormat.Style
            Me.Type = bulletFormat.Type
            Me.FontName = bulletFormat.Font.Name
        End Sub

        Public Sub ApplyTo(bulletFormat As PowerPointObject.BulletFormat)
            ' The type is set first. Style and font apply only when a bullet is shown, and a
            ' character only when the bullet is not numbered.
            bulletFormat.Type = Me.Type
            If Not Me.Type = PowerPointObject.PpBulletType.ppBulletNone Then
                bulletFormat.Style = Me.Style
                If Not Me.Type = PowerPointObject.PpBulletType.ppBulletNumbered Then
                    bulletFormat.Character = Me.Character
                End If
                bulletFormat.Font.Name = Me.FontName
            End If
        End Sub
    End Class
End Namespace
