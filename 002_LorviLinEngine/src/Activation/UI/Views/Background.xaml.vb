' Builds an overlay window that covers the host's main window, clipped to the area of its ribbon
' pane. Show finds the main window handle, sizes the overlay to that window, and resets the base
' clip to the full overlay. It then adds the ribbon rectangle, measured from the single
' "MsoWorkPane"/"Ribbon" child window, before displaying.
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Media
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Activation.UI.Views

    ''' <summary>
    ''' Interaction logic for Background.xaml
    ''' </summary>
    Public Class Background

        Public Sub Show()
            Dim handle As IntPtr = New IntPtr(Engine.Instance.GetMainWindowHandle())
            Me.SetOwner(handle)
            ' Sizing must come first, because the next line reads the resulting Width and Height
            ' for the base clip rectangle.
            SetWindowSize(handle)
            ClippedRect.Rect = New Rect(0, 0, Width, Height)
            SetRibbonSize(handle)
            ' Base Show runs only after the clip geometry is complete.
            MyBase.Show()
        End Sub

        Private Sub SetRibbonSize(ByVal hWnd As IntPtr)
            Dim ribbonMeasurements As RibbonMeasurements = RibbonMeasurements.GetMeasurements
            Dim ribbonRect As Rect = GetRibbonRect(ribbonMeasurements, hWnd)
            ClippingGroup.Children.Add(New RectangleGeometry(ribbonRect))
        End Sub

        Private Shared Function GetRibbonRect(ribbonMeasurements As RibbonMeasurements, ByVal hWnd As IntPtr) As Rect
            Dim rect As Rect
            Dim dockTopRectangle As RectangleF = GetDockTopRectangle(hWnd)
            ' The ribbon band starts at RibbonTop and trims both RibbonTop and RibbonBottomOffset
            ' from the pane height. For example, a pane 150 high with top 30 and offset 10 gives a
            ' band at y 30 that is 110 high.
            rect = New Rect(0, ribbonMeasurements.RibbonTop, dockTopRectangle.Width, dockTopRectangle.Height - ribbonMeasurements.RibbonTop - ribbonMeasurements.RibbonBottomOffset)
            Return rect
        End Function

        Private Shared Function GetDockTopRectangle(ByVal hWnd As IntPtr) As RectangleF
            ' Single throws unless exactly one matching child window exists.
            Dim dockTopWindow As ManagedWindow = ManagedWindow.GetWindows(hWnd, "MsoWorkPane", "Ribbon").Single
            Return WindowPosition.GetRectangle(dockTopWindow)
        End Function

        Private Sub SetWindowSize(ByVal hWnd As IntPtr)
            Dim manageWindow As New ManagedWindow(hWnd)
            Dim rectangle As RectangleF = WindowPosition.GetRectangle(manageWindow)
            Me.FitSizeToRectangle(rectangle)
        End Sub
    End Class
End Namespace
