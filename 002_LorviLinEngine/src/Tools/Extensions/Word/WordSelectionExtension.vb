Option Explicit On
Option Strict On

Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.Word
Imports LorviLin.Common

Namespace Tools.Extensions.Word
    Friend Module WordSelectionExtension
        ''' <summary>
        ''' Returns the shapes list empty as no error can be raised. 
        ''' </summary>
        ''' <param name="selection"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Extension()>
        Public Function SaferShapes(selection As Selection) As IList(Of Shape)
            Try
                Return selection.ShapeRange.ToList
            Catch
                Return New List(Of Shape)
            End Try
        End Function

        ''' <summary>
        ''' Determines if selection is a Shape
        ''' (wdSelectionShape or wdSelectionInlineShape)
        ''' </summary>
        ''' <param name="selection"></param>
        <Extension()>
        Public Function IsShape(selection As Selection) As Boolean
            ' Any other selection type makes both this and IsText return False.
            Return selection.Type = WdSelectionType.wdSelectionShape OrElse
                   selection.Type = WdSelectionType.wdSelectionInlineShape
        End Function

        ''' <summary>
        ''' Determines if selection is some text
        ''' (wdSelectionNormal or wdSelectionIP)
        ''' </summary>
        ''' <param name="selection"></param>
        <Extension()>
        Public Function IsText(selection As Selection) As Boolean
            Return selection.Type = WdSelectionType.wdSelectionIP OrElse
                 selection.Type = WdSelectionType.wdSelectionNormal
        End Function

        ''' <summary>
        ''' Try getting Shape in range
        ''' </summary>
        ''' <param name="Selection"></param>
        ''' <returns></returns>
        <Extension()>
        Function TryGetShapesInRange(selection As Selection) As ShapeRange
            Try
                ' Unlike SaferShapes, a failure here is logged and returns Nothing, not an empty
                ' collection.
                Return selection.Range.ShapeRange
            Catch ex As Exception
                Logging.Log.Error($"[{NameOf(TryGetShapesInRange)}] An exception was thrown.", ex)
                Return Nothing
            End Try
        End Function
    End Module
End Namespace
