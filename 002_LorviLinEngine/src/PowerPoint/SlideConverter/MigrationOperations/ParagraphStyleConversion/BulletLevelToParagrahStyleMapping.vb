' Chooses a destination paragraph style for a source bullet level. Each list is reduced to its
' bulleted styles and ordered by IndentLevel. The source level is then used as a zero-based index,
' clamped to the last position. Layout styles are tried before master styles, and the last
' bulleted master style in list order is the final fallback. Nothing is returned only when neither
' list has a bulleted style.
Imports LorviLin.Engine.PowerPoint.Paragraph.ParagraphStyles
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.SlideConverter.MigrationOperations.ParagraphStyleConversion

Public Module BulletLevelToParagrahStyleMapping

    Public Function GetMatchingStyleForBulletLevel(sourceBulletLevel As Integer,
                                                   stylesFromDestinationLayout As List(Of ParagraphStyle),
                                                   stylesFromDestinationMaster As List(Of ParagraphStyle)) As ParagraphStyle
        Dim stylesWithBulletFromLayout As List(Of ParagraphStyle) = stylesFromDestinationLayout.Where(Function(s) s.IsBulleted()).ToList()
        Dim stylesWithBulletFromMaster As List(Of ParagraphStyle) = stylesFromDestinationMaster.Where(Function(s) s.IsBulleted()).ToList()

        If Not StylesWithBulletExist(stylesWithBulletFromLayout, stylesWithBulletFromMaster) Then
            Return Nothing
        End If

        Return GetMatchingStyle(sourceBulletLevel, stylesWithBulletFromLayout, stylesWithBulletFromMaster)
    End Function

    Private Function StylesWithBulletExist(stylesWithBulletFromLayout As List(Of ParagraphStyle),
                                           stylesWithBulletFromMaster As List(Of ParagraphStyle)) As Boolean
        Dim bulletStyles As List(Of ParagraphStyle) = stylesWithBulletFromLayout.Concat(stylesWithBulletFromMaster).ToList()
        Return bulletStyles.Any()
    End Function

    Private Function GetMatchingStyle(sourceBulletLevel As Integer,
                                      stylesWithBulletFromLayout As List(Of ParagraphStyle),
                                      stylesWithBulletFromMaster As List(Of ParagraphStyle)) As ParagraphStyle
        ' For example, suppose the layout has bulleted styles with IndentLevel 1, 2 and 3 and the
        ' source level is 5. Count-1 is 2, so index 2 is chosen and the IndentLevel 3 style is
        ' returned. A source level of 1 gives the IndentLevel 2 style.
        Dim matchingStyleFromLayout As ParagraphStyle = TryGetMatchingStyleFrom(stylesWithBulletFromLayout,
                                                                               GetTargetBulletLevel(sourceBulletLevel, stylesWithBulletFromLayout))
        If matchingStyleFromLayout IsNot Nothing Then
            Return matchingStyleFromLayout
        End If

        ' The master list is reached only when the layout lookup yields Nothing. For example, with
        ' no bulleted layout styles, Count-1 is -1 and ElementAtOrDefault(-1) returns Nothing.
        Dim matchingStyleFromMaster As ParagraphStyle = TryGetMatchingStyleFrom(stylesWithBulletFromMaster,
                                                                                GetTargetBulletLevel(sourceBulletLevel, stylesWithBulletFromMaster))

        If matchingStyleFromMaster IsNot Nothing Then
            Return matchingStyleFromMaster
        End If

        ' Taken from the master list's original order, not from the IndentLevel ordering.
        Return stylesWithBulletFromMaster.Last()
    End Function

    Private Function GetTargetBulletLevel(sourceBulletLevel As Integer, destinationStylesWithBullet As List(Of ParagraphStyle)) As Integer
        Dim count As Integer = destinationStylesWithBullet.Count - 1
        ' Only the upper bound is clamped, so a negative source level stays negative and finds no
        ' element.
        Dim bulletLevel As Integer = Math.Min(sourceBulletLevel, count)
        Return bulletLevel
    End Function

    Private Function TryGetMatchingStyleFrom(stylesWithBullet As List(Of ParagraphStyle), bulletLevel As Integer) As ParagraphStyle
        ' OrderBy is stable, so styles with equal IndentLevel keep their list order. An
        ' out-of-range index yields Nothing instead of throwing.
        Return stylesWithBullet.OrderBy(Function(s) s.IndentLevel).ElementAtOrDefault(bulletLevel)
    End Function

End Module

End Namespace
