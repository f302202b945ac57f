' Keeps a shape's legacy animation settings when a PowerPoint shape is refreshed by replacing it.
' HandleAnimationDuringUpdate snapshots the settings before calling the updater and applies them
' to the shape it returns. The snapshot class copies ten AnimationSettings values and writes them
' back, converting tri-state flags to Boolean and back.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions

Namespace ImportExcel.LorviLinLink
Public Class PowerPointAnimationPreserver
    Public Shared Function HandleAnimationDuringUpdate(shapeToUpdate As Shape,
                                                       updater As Func(Of Shape)) As Shape
        ' For a grouped shape, the settings of its parent group are used, both when reading and
        ' when restoring.
        Dim basicShape = If(shapeToUpdate.IsPartOfGroup, shapeToUpdate.ParentGroup, shapeToUpdate)

        ' The snapshot must be taken before the updater runs, since the shape returned afterwards
        ' is the one that receives the settings.
        If basicShape.AnimationSettings.Animate.ToBoolean() Then
            Dim animationSnapshot = AnimationSettingsSnapshot.Create(basicShape.AnimationSettings)
            Dim updatedShape = updater.Invoke()
            Dim updatedBasicShape = If(updatedShape.IsPartOfGroup, updatedShape.ParentGroup, updatedShape)
            animationSnapshot.Apply(updatedBasicShape.AnimationSettings)

            Return updatedShape
        End If

        ' With animation off there is nothing to restore, so the updater's result is returned
        ' unchanged.
        Return updater.Invoke()
    End Function

    Private Class AnimationSettingsSnapshot
        Public Shared Function Create(animationSettings As AnimationSettings) As AnimationSettingsSnapshot
            Return New AnimationSettingsSnapshot() _
            With {
                    ._advanceMode = animationSettings.AdvanceMode,
                    ._advanceTime = animationSettings.AdvanceTime,
                    ._afterEffect = animationSettings.AfterEffect,
                    ._animate = animationSettings.Animate.ToBoolean(),
                    ._animateBackground = animationSettings.AnimateBackground.ToBoolean(),
                    ._animateTextInReverse = animationSettings.AnimateTextInReverse.ToBoolean(),
                    ._animationOrder = animationSettings.AnimationOrder,
                    ._entryEffect = animationSettings.EntryEffect,
                    ._textLevelEffect = animationSettings.TextLevelEffect,
                    ._textUnitEffect = animationSettings.TextUnitEffect
                }
        End Function

        ''' <summary>
        ''' Only these ten values are carried over; other animation data of the old shape is not
        ''' copied here.
        ''' </summary>
        Private _advanceMode As PpAdvanceMode
        Private _advanceTime As Single
        Private _afterEffect As PpAfterEffect
        Private _animate As Boolean
        Private _animateBackground As Boolean
        Private _animateTextInReverse As Boolean
        Private _animationOrder As Integer
        Private _entryEffect As PpEntryEffect
        Private _textLevelEffect As PpTextLevelEffect
        Private _textUnitEffect As PpTextUnitEffect

        ''' <summary>
        ''' Writes every stored value onto the target settings, including Animate, in the order the
        ''' fields are declared.
        ''' </summary>
        Public Sub Apply(animationSettings As AnimationSettings)
            animationSettings.AdvanceMode = _advanceMode
            animationSettings.AdvanceTime = _advanceTime
            animationSettings.AfterEffect = _afterEffect
            animationSettings.Animate = _animate.ToMsoTriState()
            animationSettings.AnimateBackground = _animateBackground.ToMsoTriState()
            animationSettings.AnimateTextInReverse = _animateTextInReverse.ToMsoTriState()
            animationSettings.AnimationOrder = _animationOrder
            animationSettings.EntryEffect = _entryEffect
            animationSettings.TextLevelEffect = _textLevelEffect
            animationSettings.TextUnitEffect = _textUnitEffect
        End Sub

    End Class
End Class
End Namespace
