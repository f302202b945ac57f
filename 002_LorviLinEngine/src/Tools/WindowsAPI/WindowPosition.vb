Namespace Tools.WindowsAPI
    ''' <summary>
    ''' Screen positions in WPF units: device pixels divided by the display scaling (1.5 at 144 dpi).
    ''' </summary>
    Public NotInheritable Class WindowPosition
        Private Const DefaultDpi As Single = 96.0F

        Private Shared ReadOnly Scaling As New Lazy(Of PointF)(AddressOf ReadScaling)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property XScaling As Single
            Get
                Return Scaling.Value.X
            End Get
        End Property

        Public Shared ReadOnly Property YScaling As Single
            Get
                Return Scaling.Value.Y
            End Get
        End Property

        ''' <summary>The window's bounds on the screen, in WPF units.</summary>
        Public Shared Function GetRectangle(window As ManagedWindow) As RectangleF
            Dim bounds = NativeApiWrapper.GetWindowRectangle(window.Handle)
            Return New RectangleF(bounds.X / XScaling, bounds.Y / YScaling, bounds.Width / XScaling, bounds.Height / YScaling)
        End Function

        Private Shared Function ReadScaling() As PointF
            Try
                Using graphics As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                    Return New PointF(graphics.DpiX / DefaultDpi, graphics.DpiY / DefaultDpi)
                End Using
            Catch ex As Exception
                ' No display: no scaling.
                Return New PointF(1.0F, 1.0F)
            End Try
        End Function
    End Class
End Namespace
