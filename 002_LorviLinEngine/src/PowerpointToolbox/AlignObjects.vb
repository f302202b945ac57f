' Makes every shape in the current PowerPoint selection the same height, or the same width, as the
' first selected shape. Both routines read the active window's selection and act only when it is a
' shape selection. Any other kind of selection gets a critical message box instead.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Language

Namespace PowerpointToolbox

    Public NotInheritable Class AlignObjects
        ''' <summary>
        ''' Disable default constructor
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The first shape of the selection range sets the reference height, so with two shapes of
        ''' heights 50 and 80 both end at 50. A selection holding a single shape changes nothing and
        ''' shows no message.
        ''' </summary>
        Friend Shared Sub SpreadHeight()
            Dim pptApp As Application = Engine.PowerPoint.Application

            If pptApp.ActiveWindow.Selection.Type = PpSelectionType.ppSelectionShapes Then

                Dim selShapes As ShapeRange = pptApp.ActiveWindow.Selection.ShapeRange

                If selShapes.Count > 1 Then
                    Dim Hsize As Single = selShapes(1).Height

                    For Each currentShape As Shape In selShapes
                        currentShape.Height = Hsize
                    Next
                End If
            Else
                Common.UserDialog.ShowMsgBox(Messages.PowerPoint.ShapeMustBeSelected,
                                             MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground,
                                             Messages.Instance.Common.TitleActionImpossible)
            End If
        End Sub

        ''' <summary>
        ''' Follows the same flow as SpreadHeight, but copies the first selected shape's width to
        ''' the others.
        ''' </summary>
        Friend Shared Sub SpreadWidth()
            Dim PowerPointApp As Application = Engine.PowerPoint.Application

            If PowerPointApp.ActiveWindow.Selection.Type = PpSelectionType.ppSelectionShapes Then

                Dim selShapes As ShapeRange = PowerPointApp.ActiveWindow.Selection.ShapeRange

                If selShapes.Count > 1 Then
                    Dim Hsize As Single = selShapes(1).Width

                    For Each currentShape As Shape In selShapes
                        currentShape.Width = Hsize
                    Next
                End If
            Else
                Common.UserDialog.ShowMsgBox(Messages.PowerPoint.ShapeMustBeSelected,
                                             MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground,
                                             Messages.Instance.Common.TitleActionImpossible)
            End If
        End Sub

    End Class
End Namespace
