Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions
    ''' <summary>
    ''' Extensions for PowerPoint <see cref="TextRange"/>: positions and bullets.
    ''' </summary>
    Public Module PptTextRangePositionExtensions

        ''' <summary>
        ''' The 1-based position of the last character of the range: Start 3 and Length 4 give 6.
        ''' </summary>
        <Extension>
        Public Function [End](textRange As TextRange) As Integer
            Return textRange.Start + textRange.Length - 1
        End Function

        ''' <summary>
        ''' Puts the text cursor before the character at the 1-based <paramref name="position"/>.
        ''' </summary>
        <Extension>
        Public Sub PositionCursor(textRange As TextRange, position As Integer)
            textRange.Characters(position, 0).Select()
        End Sub

        <Extension>
        Public Function HasVisibleBullets(textRange As TextRange) As Boolean
            With textRange.ParagraphFormat.Bullet
                Return .Visible = MsoTriState.msoTrue AndAlso .Type <> PpBulletType.ppBulletNone
            End With
        End Function

    End Module
End Namespace
