Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions
    ''' <summary>
    ''' Extensions for PowerPoint <see cref="TextRange"/>: positions, bullets and the first LorviLin link.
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

        ''' <summary>
        ''' The part of the range covered by its first LorviLin link, over all the runs that link
        ''' spans; Nothing when the range has none.
        ''' </summary>
        <Extension>
        Public Function GetSubTextRangeMatchingFirstLorviLinLink(textRange As TextRange) As TextRange
            Dim runs = textRange.RunList()
            Dim first = runs.FindIndex(Function(run) IsLorviLinRun(run))
            If first < 0 Then Return Nothing
            Dim screenTip = runs(first).Hyperlink().ScreenTip
            Dim last = first
            While last + 1 < runs.Count AndAlso IsLorviLinRun(runs(last + 1)) AndAlso runs(last + 1).Hyperlink().ScreenTip = screenTip
                last += 1
            End While
            Return textRange.Characters(runs(first).Start - textRange.Start + 1, runs(last).End() - runs(first).Start + 1)
        End Function

        Private Function IsLorviLinRun(run As TextRange) As Boolean
            Dim link = run.Hyperlink()
            Return link IsNot Nothing AndAlso link.ScreenTip IsNot Nothing AndAlso link.IsLorviLinLink()
        End Function

    End Module
End Namespace
