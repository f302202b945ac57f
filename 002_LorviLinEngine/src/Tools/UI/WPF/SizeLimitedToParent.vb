' A panel that hosts a single child. It measures the child only at the child's minimum size, then
' arranges it across the full final size, and reports no more than what the child actually
' rendered.
Imports System.Windows
Imports System.Windows.Controls

Namespace Tools.UI.WPF

#Region " Classes "

  Public Class SizeLimitedToParent : Inherits Panel

#Region " Overridden Methods "

    Protected Overrides Function MeasureOverride(availableSize As Size) As Size

      ' Needs at least one child, since index 0 fails on an empty panel. Any other children are
      ' never measured or arranged.
      Dim firstChild = InternalChildren(0)

      Dim size = New Size With {.Width = CDbl(firstChild.GetValue(MinWidthProperty)),
                                .Height = CDbl(firstChild.GetValue(MinHeightProperty))}

      firstChild.Measure(size)

      ' Asking only for the minimum keeps the panel from demanding more space than its parent
      ' offers.
      Return size 'This will not be the actual size, just need any that's < availableSize

    End Function

#End Region

#Region " Public Methods "

    Protected Overrides Function ArrangeOverride(finalSize As Size) As Size

      Dim firstChild = InternalChildren(0)

      firstChild.Arrange(New Rect(0,
                                  0,
                                  finalSize.Width,
                                  finalSize.Height))

      ' Clamps to the child's rendered size. With a final width of 400 and a child rendered 250
      ' wide, the result is 250.
      If finalSize.Width > firstChild.RenderSize.Width Then finalSize.Width = firstChild.RenderSize.Width

      If finalSize.Height > firstChild.RenderSize.Height Then finalSize.Height = firstChild.RenderSize.Height

      Return finalSize

    End Function

#End Region

  End Class

#End Region

End Namespace
