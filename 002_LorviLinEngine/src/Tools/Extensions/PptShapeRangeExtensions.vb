Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Logging

Namespace Tools.Extensions
    ''' <summary>
    ''' Extensions for PowerPoint <see cref="ShapeRange"/>.
    ''' </summary>
    Public Module PptShapeRangeExtensions

        <Extension>
        Public Function ToEnumerable(shapeRange As ShapeRange) As IEnumerable(Of Shape)
            Return shapeRange.Cast(Of Shape)()
        End Function

        ''' <summary>
        ''' Applies the format picked up last; a range that refuses it is logged and left as it is.
        ''' </summary>
        <Extension>
        Public Sub SaferApplyFormat(shapeRange As ShapeRange)
            Try
                shapeRange.Apply()
            Catch ex As Exception
                Log.Warning($"Format could not be applied to shapes: {ex.Message}")
            End Try
        End Sub

    End Module
End Namespace
