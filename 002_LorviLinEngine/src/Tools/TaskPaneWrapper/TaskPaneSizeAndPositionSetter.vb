Imports Microsoft.Office.Tools

Namespace Tools.TaskPaneWrapper
    ''' <summary>
    ''' Sizes task panes in DPI-independent units (96 dots an inch), so a pane looks as wide at any
    ''' display scaling.
    ''' </summary>
    Public NotInheritable Class TaskPaneSizeAndPositionSetter
        Private Const DefaultDpi As Single = 96.0F

        Private Sub New()
        End Sub

        Public Shared Sub SetDpiIndependentWidth(pane As CustomTaskPane, width As Integer)
            pane.Width = CInt(Math.Round(width * GetScaleFactor()))
        End Sub

        Public Shared Function GetDpiIndependentWidth(pane As CustomTaskPane) As Integer
            Return CInt(Math.Round(pane.Width / GetScaleFactor()))
        End Function

        Private Shared Function GetScaleFactor() As Single
            Try
                Using graphics As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                    Return graphics.DpiX / DefaultDpi
                End Using
            Catch ex As Exception
                ' No display (as under tests): no scaling.
                Return 1.0F
            End Try
        End Function
    End Class
End Namespace
