Imports System.Runtime.CompilerServices
Imports System.Threading.Tasks
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Tools.Extensions
    ''' <summary>
    ''' Extensions for PowerPoint <see cref="Shape"/> and <see cref="ShapeRange"/>: copy and paste
    ''' into other shapes collections.
    ''' </summary>
    Public Module PptShapeCopyExtensions

        ''' <summary>
        ''' Copies the shape and pastes it into <paramref name="destinationShapes"/>; returns the
        ''' pasted range.
        ''' </summary>
        <Extension>
        Public Async Function CopyPasteFunctionToShapesAsync(shape As Shape, destinationShapes As Shapes) As Task(Of ShapeRange)
            Return Await ClipboardAPI.ClipboardWrapper.CopyPasteFunctionAsync(Function()
                                                                                  shape.Copy()
                                                                                  Return destinationShapes.Paste()
                                                                              End Function)
        End Function

        <Extension>
        Public Sub CopyPasteActionToShapes(shapeRange As ShapeRange, destinationShapes As Shapes)
            ClipboardAPI.ClipboardWrapper.CopyPasteFunction(Function()
                                                                shapeRange.Copy()
                                                                Return destinationShapes.Paste()
                                                            End Function)
        End Sub

    End Module
End Namespace
