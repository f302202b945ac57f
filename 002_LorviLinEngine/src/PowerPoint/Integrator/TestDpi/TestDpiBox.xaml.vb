' Opens two owned test windows showing the same text, both snapping to device pixels and differing
' only in layout rounding, so clipped right borders can be compared side by side. The Increment
' button lengthens the text to change the window width.
Imports System.ComponentModel
Imports System.Net.Mime.MediaTypeNames
Imports System.Windows
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Integrator.TestDpi

Public Class TestDpiBox
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Text displayed in place holder
    ''' </summary>
    Public Property Text As String

    Public Sub New(boxText As String, snapToDevicePixels As Boolean, layoutRounding As Boolean)
        Me.Text = boxText
        ' These layout settings are applied before InitializeComponent builds the content.
        SnapsToDevicePixels = snapToDevicePixels
        UseLayoutRounding = layoutRounding
        InitializeComponent()
        DataContext = Me
        Me.SetOwner(New IntPtr(Engine.Instance.GetMainWindowHandle()))
    End Sub

    Public Shared Sub ShowAllWindows()
        Dim initialText = "The purpose of this window is to detect UI problems such as cropped right borders." & Environment.NewLine &
                          "Such problem can occur when UseLayoutRounding is true." & Environment.NewLine &
                          "It may occur depending on window width calculation. Press button to increment text length."
        ShowWindow(initialText, False)
        ShowWindow(initialText, True)
    End Sub

    Private Shared Sub ShowWindow(boxText As String, layoutRounding As Boolean)
        Dim dpiWindow = New TestDpiBox(boxText, snapToDevicePixels:=True, layoutRounding:=layoutRounding)

        dpiWindow.Show()
        ' The rounding window moves up and the other moves down by half its height, e.g. 100 each
        ' for a height of 200, separating them vertically.
        dpiWindow.Top += If(layoutRounding, -dpiWindow.Height / 2, dpiWindow.Height / 2)

    End Sub

    Private Sub Increment_OnClick(sender As Object, e As RoutedEventArgs)
        Text = Text & "."
        ' Text has no notifying setter, so the change is raised here for the binding to pick up.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Text"))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub Cancel_OnClick(sender As Object, e As RoutedEventArgs)
        Close()
    End Sub
End Class
End Namespace
