Option Explicit On
Option Strict On

Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Core

Namespace Tools.Extensions.Word

    ''' <summary>
    ''' This class will be used to define some shapes extensions (WordShapeRange could be an another way)
    ''' Goal is to describe shapes processing when grouped
    ''' (normally Powerpoint ungroup shape before runnning Insert Picture)
    ''' (not sure normally MS Word does same that with Excel Charts. Can be changed later)
    ''' </summary>

    Public Module WordShapeExtension

        ''' <summary>
        ''' A group returns its GroupItems, lazily cast. Any other shape returns a one-element
        ''' array.
        ''' </summary>
        <Extension()>
        Public Function InnerShapes(shape As Shape) As IEnumerable(Of Shape)
            If shape.Type = MsoShapeType.msoGroup Then
                Return shape.GroupItems.Cast(Of Shape)
            Else
                Return New Shape() {shape}
            End If
        End Function

        ''' <summary>
        ''' Safely tries accessing the shape textFrame.Range
        ''' not completely sure if error can be raised
        ''' bypasses the exception if needed
        ''' </summary>
        <Extension()>
        Public Function TryHasTextRange(shape As Shape) As Boolean
            Try
                ' The range is never used. Reaching it without an exception is the whole test.
                Dim range As Range = shape.TextFrame.TextRange
                Return True
            Catch
                Return False
            End Try
        End Function

    End Module
End Namespace
