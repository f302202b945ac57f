' Covers the active Office host window with an overlay window, sized to that window and marking a
' drop area inside it, then shows it. Each Friend Show overload reads the window bounds and drop
' area from a PowerPoint presentation, Excel workbook or Word document, and passes them to the
' private Show. Disposing closes the window, so a Using block can wrap a drag.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Interop
Imports Jalbera.LorviLin.Common.WindowsAPI.Flags
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.Word

Namespace Tools.UI.WPF
<System.Reflection.Obfuscation(ApplyToMembers:=False, Exclude:=True)>
Public Class RectangleNoDropOverlay
    Implements IDisposable

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Friend Overloads Sub Show(ByVal presentation As MsPowerPoint.Presentation)
        Me.Show(presentation.GetWindowRectangle, presentation.GetSlidePaneRectangle(True).ToRect())
    End Sub

    Friend Overloads Sub Show(ByVal workbook As MsExcel.Workbook)
        Me.Show(workbook.GetWindowRectangle, workbook.GetSpreadsheetRectangle)
    End Sub

    Friend Overloads Sub Show(ByVal document As MsWord.Document)
        Me.Show(document.GetWindowRectangle, document.GetRectangle)
    End Sub

    ''' <summary>
    ''' Bounds are set before MyBase.Show so the window first appears already covering the host
    ''' window.
    ''' </summary>
    Private Overloads Sub Show(ByVal window As RectangleF, ByVal dropArea As Rect)

        Me.Left = window.Left
        Me.Top = window.Top
        Me.Width = window.Width
        Me.Height = window.Height

        Me.OverlayArea.Rect = dropArea

        MyBase.Show()

    End Sub

    Protected Overrides Sub HighlightForm_MouseMove(sender As Object, e As EventArgs)
        'window behind highlight form does not receive mouse events => skip communicating mouse up triggered from drag source
    End Sub

    ''' <summary>
    ''' Closing is the only cleanup, so leaving a Using block ends the overlay, even on an
    ''' exception.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Close()
    End Sub

End Class
End Namespace
