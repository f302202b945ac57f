Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.Extensions
    Public Module PptFillFormatExtensions

        ''' <summary>
        ''' Indicates whether the fill is patterned.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function HasPatternBackground(fillFormat As MsPowerPoint.FillFormat) As Boolean
            ' Only patterned fills count; solid, gradient, textured and picture fills return
            ' False.
            Return fillFormat.Type = MsoFillType.msoFillPatterned
        End Function

        ''' <summary>
        ''' Indicates whether the fill is a gradient.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function HasGradientBackground(fillFormat As MsPowerPoint.FillFormat) As Boolean
            ' Any gradient fill counts, whatever its stops, angle or preset.
            Return fillFormat.Type = MsoFillType.msoFillGradient
        End Function

    End Module
End Namespace
