' A StackPanel whose arrange pass can lay children out in reverse collection order, placing each
' at its desired size and reporting the stacked extent along its orientation.
Imports System.Windows
Imports System.Windows.Controls

Namespace Tools.UI.WPF

  Public Class BottomUpStackPanel
    Inherits StackPanel

#Region " Constructors "

    Public Sub New()

      ' Reversal is on by default, so the last child added ends up first, at the origin.
      ReverseOrder = True

    End Sub

#End Region

#Region " Properties "

    Public Property ReverseOrder As Boolean

#End Region

#Region " Public Methods "

    Protected Overrides Function ArrangeOverride(arrangeSize As Size) As Size

      Dim x As Double = 0

      Dim y As Double = 0

      ' With ReverseOrder true the last child is placed at (0,0). Children get their desired size,
      ' not the panel's cross-axis size.
      For Each child In If(ReverseOrder, InternalChildren.Cast(Of UIElement).Reverse, InternalChildren.Cast(Of UIElement))

        Dim desiredSize = child.DesiredSize

        child.Arrange(New Rect(New Point(x, y), desiredSize))

        If Orientation = Orientation.Horizontal Then

          x = x + desiredSize.Width

        Else

          y = y + desiredSize.Height

        End If

      Next

      If Orientation = Orientation.Horizontal Then

        ' The width is the sum of the children's widths, e.g. 30 and 50 give 80. The height is
        ' taken from the arrange size as given.
        Return New Size(x, arrangeSize.Height)

      Else

        Return New Size(arrangeSize.Width, y)

      End If

    End Function

#End Region

  End Class

End Namespace
