' Positions a window over the slide area and draws one rotated rectangle for each given shape.
' Show first converts the shapes, plus a rectangle covering the whole slide, to screen
' coordinates. It treats the last converted item as the slide and derives the window bounds from
' it and the slide pane. Once the window is sized, the remaining rectangles are shifted into
' window coordinates and added to the clipping, highlight and halo groups before the window is
' shown. If the conversion yields Nothing, the call returns before the window is changed.
#Region " Imports "

Imports System.Runtime.CompilerServices

Imports System.Drawing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Media.Effects

Imports LorviLin.Engine.Tools.Extensions.PptPresentationExtension
Imports LorviLin.Engine.Tools.Powerpoint.PointsToWPFPixelsConverter

#End Region

Namespace Tools.UI.WPF

#Region " Classes "

  ''' <summary>Rectangle showing highlighted elements</summary>
  <System.Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
  Public Class MultiRectanglePreview

#Region " Public Methods "

    ''' <summary>Shows a rough wpf view of the shapes</summary>
    Friend Shadows Sub Show(shapeRectangles As List(Of Powerpoint.RectangleWithRotation),
                            presentation As Microsoft.Office.Interop.PowerPoint.Presentation,
                           Optional ByRef selectionChanged As Boolean = False)

      ' selectionChanged is passed by reference through to the conversion, so any value assigned
      ' there reaches Show's caller.
      Dim screenSlideRectangles = GetScreenRectangles(shapeRectangles, presentation, selectionChanged)
      If screenSlideRectangles Is Nothing Then Exit Sub

      ' Drops the trailing slide rectangle: three shapes plus the slide give four items, and
      ' Take(3) keeps the shapes.
      Dim windowRectangles = screenSlideRectangles.Take(screenSlideRectangles.Count - 1)
      Dim slideRectangle = screenSlideRectangles.Last
      Dim paneRectangle = presentation.GetSlidePaneRectangle(False)
      Dim windowRectangle = GetWindowRectangle(presentation, paneRectangle, slideRectangle.Rectangle)

      SetWindowRectangle(windowRectangle)

      SetClippingAndHighlightRectangles(windowRectangles, windowRectangle)

      ' Runs only after the geometry is filled. Shadows hides the parameterless base Show, so
      ' callers must supply shapes here.
      MyBase.Show()

    End Sub

    Private Sub SetClippingAndHighlightRectangles(shapeRectangles As IEnumerable(Of Powerpoint.RectangleWithRotation),
                                       windowRectangle As RectangleF)

      ' New collections on each call stop highlights from an earlier Show from piling up.
      Clippings.Children = New GeometryCollection

      HilightRectangles.Children = New GeometryCollection

      HaloRectangles.Children = New GeometryCollection

      For Each shapeRectangle In shapeRectangles

        ' Converts screen positions to window-relative ones: a shape at left 500 in a window at
        ' left 300 gets left 200.
        Dim top = shapeRectangle.Top - windowRectangle.Top

        Dim left = shapeRectangle.Left - windowRectangle.Left

        Dim slideStartRectangle = New Rect(left, top, shapeRectangle.Width, shapeRectangle.Height)

        ' The rotation pivots on the rectangle's centre. A rectangle at left 200 and width 100
        ' turns about x = 250.
        Dim clippingRectangle = New RectangleGeometry With {.Transform = New RotateTransform(shapeRectangle.Rotation,
                                                                                   slideStartRectangle.Left + (slideStartRectangle.Width / 2),
                                                                                   slideStartRectangle.Top + (slideStartRectangle.Height / 2)),
                                                                                   .Rect = slideStartRectangle}

        ' The same geometry instance goes into all three groups, so a later change to it would
        ' show in each.
        Clippings.Children.Add(clippingRectangle)

        SetHighlightRectangle(HilightRectangles, clippingRectangle)

        SetHighlightRectangle(HaloRectangles, clippingRectangle)

      Next

    End Sub

    ''' <summary>Sets the highlight and shadow behind a highlighted element</summary>
    Private Shared Sub SetHighlightRectangle(hilightRectangles As GeometryGroup, hilightedRectangle As RectangleGeometry)

      ' The geometry is added as is, with no offset or resize of its own.
      hilightRectangles.Children.Add(hilightedRectangle)

    End Sub

    Private Shared Function GetScreenRectangles(shapeRectangles As List(Of Powerpoint.RectangleWithRotation),
                                                presentation As Microsoft.Office.Interop.PowerPoint.Presentation,
                                                ByRef selectionChanged As Boolean) As IEnumerable(Of Powerpoint.RectangleWithRotation)

      Dim pageSetup = presentation.PageSetup

      'adding the size of the slide to be able to get the proper size of slide in any wholescreeen.

      Dim slideRectangle = New RectangleF(0, 0, pageSetup.SlideWidth, pageSetup.SlideHeight)

      ' The slide rectangle spans the page setup size at the origin with zero rotation.
      Dim slideRectangleWithRotation = New Powerpoint.RectangleWithRotation(0, slideRectangle, False)

      ' Union puts the slide rectangle after the distinct shapes, which is the order Show relies
      ' on when it takes the last item as the slide.
      Return CheckWindowAndConvert(shapeRectangles.Union({slideRectangleWithRotation}), presentation, selectionChanged)

    End Function

    ''' <summary>sets the window size and location</summary>
    Private Sub SetWindowRectangle(windowRectangle As RectangleF)

      ' Left, Top, Width and Height all come straight from the computed window rectangle.
      Left = windowRectangle.X

      Top = windowRectangle.Y

      Width = windowRectangle.Width

      Height = windowRectangle.Height

      'The size of the slide to clip the shape with the presentation size so we don't shoe only a part of the shape when it's larger in height than the slide 
      Dim slideWindowRectange = New Rect(0, 0, windowRectangle.Width, windowRectangle.Height)

      ' In window-local coordinates the slide geometry starts at the origin and covers the whole
      ' window.
      SlideGeometry.Rect = slideWindowRectange

    End Sub

#End Region

  End Class

#End Region

End Namespace
