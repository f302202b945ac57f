' Shows a single shared window that previews a bitmap image next to a given point, hosting a WPF
' control whose image source holds the current picture. GetInstance creates the form on demand,
' and the FormClosed handler clears it so the next call builds a fresh one. ShowPreview sizes,
' positions, fades in and shows the form. HidePreview, also wired to the hosted control's
' CloseRequest event, hides it and clears the image.
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Tools.UI.CustomTreeView
<System.Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)> _
Friend Class ImagePreview

#Region "Singleton"
    Private Shared _instance As ImagePreview

    ''' <summary>
    ''' Dropping the shared reference when the form closes keeps GetInstance from returning a closed
    ''' form.
    ''' </summary>
    Private Shared Sub CloseInstance() Handles Me.FormClosed
        _instance = Nothing
    End Sub

    ''' <summary>
    ''' Reads and writes the hosted WPF image source directly, so the form keeps no copy of its own.
    ''' </summary>
    Private Property CurrentImage As BitmapImage
        Get
            Return DirectCast(TemplatePreviewWPF1.Image1.Source, BitmapImage)
        End Get
        Set(value As BitmapImage)
            TemplatePreviewWPF1.Image1.Source = value
        End Set
    End Property

    Private Sub New()
        InitializeComponent()

        AddHandler TemplatePreviewWPF1.CloseRequest, AddressOf HidePreview
    End Sub

    Public Shared Function GetInstance() As ImagePreview
        If IsNothing(_instance) Then
            _instance = New ImagePreview
        End If
        Return _instance
    End Function
#End Region

    Public Sub ShowPreview(im As BitmapImage, availableWidth As Integer, availableHeight As Integer, upperRightCorner As Point)
        ' Compared by reference, so only the same BitmapImage object counts as already showing.
        If im Is CurrentImage Then
            'already showing the image
            Return
        End If
        If Me.Visible Then
            HidePreview()
        End If
        'Size the form upon the image size
        Dim w As Integer
        Dim h As Integer
        ' The form is clamped to the available area. For example, an 800×600 image with 500×700
        ' available gives a 500×600 form.
        If im.Height < availableHeight Then
            h = CInt(im.Height)
        Else
            h = availableHeight
        End If
        If im.Width < availableWidth Then
            w = CInt(im.Width)
        Else
            w = availableWidth
        End If
        Me.Size = New Size(w, h)
        ' The host keeps the full image size, so a larger image is clipped by the smaller form
        ' rather than scaled.
        ElementHost1.Size = New Size(CInt(im.Width), CInt(im.Height))
        ' Subtracting the form width puts its right edge at the given corner's X.
        Me.Location = New Point(upperRightCorner.X - w, upperRightCorner.Y)
        CurrentImage = im
        ' The opacity animation is set up before the form is shown, so the image fades in from
        ' fully transparent over 0.33 seconds.
        CreateFadingAnimation()
        NativeAPI.ShowInactiveTopmost(Me)
    End Sub

    Private Sub CreateFadingAnimation()
        Dim da As New DoubleAnimation()
        da.From = 0
        da.To = 1
        da.Duration = New System.Windows.Duration(TimeSpan.FromSeconds(0.33))
        Storyboard.SetTarget(da, TemplatePreviewWPF1.Image1)
        Storyboard.SetTargetProperty(da, New System.Windows.PropertyPath(System.Windows.UIElement.OpacityProperty))
        Dim sb As New Storyboard()
        sb.Children.Add(da)
        sb.Begin()
    End Sub

    ''' <summary>
    ''' Returning True lets the preview appear without taking focus from the window the user is
    ''' working in.
    ''' </summary>
    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            Return True
        End Get
    End Property

    Public Sub HidePreview()
        Me.Hide()
        ' Clearing the image lets a later ShowPreview with the same image pass the reference
        ' check.
        CurrentImage = Nothing
        Me.Visible = False
    End Sub
End Class
End Namespace
