' Lays out child elements left to right in wrapped rows and positions each row according to
' HorizontalContentAlignment: left, right, centered, or stretched by spreading spare width between
' items. Both the measure and arrange passes go through MeasureOrArrangeOverride. It first splits
' the children into Line records held in the shared _lines list, then either totals their size or
' places each child. Only the measure pass calls Measure on the children; the arrange pass
' re-splits the rows from the DesiredSize values that measuring left behind. Rows are separated by
' FixedVerticalSpaceBetweenItems and items by at least MinHorizontalSpaceBetweenItems.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace Tools.LorviLinTheme.Controls
    Public Class AlignableWrapPanel
        Inherits Panel

#Region "Private fields"

        Private Const DefaultFixedVerticalSpaceBetweenItems As Integer = 5
        Private Const DefaultMinHorizontalSpaceBetweenItems As Integer = 5

        ''' <summary>
        ''' Row descriptions from the latest ComputeLines call. The list is cleared and rebuilt on
        ''' every measure and arrange pass, and read by MeasureLines, ArrangeLines and
        ''' ComputeBonusSpaceBetweenItems.
        ''' </summary>
        Private ReadOnly _lines As New List(Of Line)()

#End Region

#Region "Exposed properties"

        ''' <summary>
        ''' All three properties are registered with AffectsArrange only. Changing one reruns
        ''' arrange, which recomputes the rows from the cached desired sizes without measuring the
        ''' children again.
        ''' </summary>
        Public Shared ReadOnly HorizontalContentAlignmentProperty As DependencyProperty =
            DependencyProperty.Register("HorizontalContentAlignment", GetType(HorizontalAlignment),
                GetType(AlignableWrapPanel),
                New FrameworkPropertyMetadata(System.Windows.HorizontalAlignment.Left, FrameworkPropertyMetadataOptions.AffectsArrange)
            )

        Public Shared ReadOnly MinHorizontalSpaceBetweenItemsProperty As DependencyProperty =
            DependencyProperty.Register("MinHorizontalSpaceBetweenItems", GetType(Integer),
                GetType(AlignableWrapPanel),
                New FrameworkPropertyMetadata(DefaultMinHorizontalSpaceBetweenItems,
                    FrameworkPropertyMetadataOptions.AffectsArrange)
            )

        Public Shared ReadOnly FixedVerticalSpaceBetweenItemsProperty As DependencyProperty =
            DependencyProperty.Register("FixedVerticalSpaceBetweenItems", GetType(Integer),
                GetType(AlignableWrapPanel),
                New FrameworkPropertyMetadata(DefaultFixedVerticalSpaceBetweenItems,
                    FrameworkPropertyMetadataOptions.AffectsArrange)
            )

#End Region

#Region "Exposed properties"

        Public Property HorizontalContentAlignment As HorizontalAlignment
            Get
                Return CType(GetValue(HorizontalContentAlignmentProperty), HorizontalAlignment)
            End Get
            Set(value As HorizontalAlignment)
                SetValue(HorizontalContentAlignmentProperty, value)
            End Set
        End Property

        Public Property MinHorizontalSpaceBetweenItems As Integer
            Get
                Return CInt(GetValue(MinHorizontalSpaceBetweenItemsProperty))
            End Get
            Set(value As Integer)
                SetValue(MinHorizontalSpaceBetweenItemsProperty, value)
            End Set
        End Property

        Public Property FixedVerticalSpaceBetweenItems As Integer
            Get
                Return CInt(GetValue(FixedVerticalSpaceBetweenItemsProperty))
            End Get
            Set(value As Integer)
                SetValue(FixedVerticalSpaceBetweenItemsProperty, value)
            End Set
        End Property

#End Region

#Region "Layout"

        Protected Overrides Function MeasureOverride(bounds As Size) As Size
            Return MeasureOrArrangeOverride(bounds, False)
        End Function

        Protected Overrides Function ArrangeOverride(bounds As Size) As Size
            Return MeasureOrArrangeOverride(bounds, True)
        End Function

        ''' <summary>
        ''' Rows are recomputed before the bonus is derived, because the bonus depends on the spare
        ''' width of the current rows. Measure returns the rows' total extent; arrange places the
        ''' children and claims the whole offered size.
        ''' </summary>
        Private Function MeasureOrArrangeOverride(bounds As Size, arrangeMode As Boolean) As Size
            ComputeLines(bounds, arrangeMode)
            Dim bonusWidth = ComputeBonusSpaceBetweenItems()
            Dim verticalSpaceBetweenItems = FixedVerticalSpaceBetweenItems
            If arrangeMode Then
                ArrangeLines(bonusWidth, verticalSpaceBetweenItems)
                Return bounds
            Else
                Return MeasureLines(verticalSpaceBetweenItems)
            End If
        End Function

#End Region

#Region "Lines computation"

        ''' <summary>
        ''' Greedy row breaking: items join the current row until the next one, plus the minimum
        ''' gap, would overflow bounds.Width. Example with width 100, gap 5 and items 40, 40, 30:
        ''' the second item checks 40+40+5=85 and fits, making the row 85 wide. The third checks
        ''' 85+30+5=120, so the row [0,2) closes and [2,3) starts at 30 wide.
        ''' </summary>
        Private Sub ComputeLines(bounds As Size, arrangeMode As Boolean)
            Dim currentFirstItemInLineIndex = 0
            Dim currentLineDimension As New Size()
            Dim children = InternalChildren
            Dim lineWidth = bounds.Width
            _lines.Clear()
            ' With no children the list stays empty, so measuring yields a zero size and nothing
            ' is arranged.
            If children.Count = 0 Then Return
            For i As Integer = 0 To children.Count - 1
                Dim child = children(i)
                ' Children are measured against the whole panel bounds, not the space left in the
                ' row. In arrange mode the DesiredSize from the preceding measure pass is reused.
                If Not arrangeMode Then child.Measure(bounds)
                Dim childSize = child.DesiredSize
                ' If the current line plus the current item's size exceed
                ' the total width, that's the end of the line: add its
                ' description to the lines array and start a new line.
                If currentLineDimension.Width + childSize.Width + MinHorizontalSpaceBetweenItems > lineWidth Then
                    ' The check also adds the gap for a row's first item. If the very first child
                    ' plus the gap is wider than the bounds, an empty row [0,0) of zero size is
                    ' recorded before it, and that row still counts toward the vertical spacing.
                    ' An oversized item is never split or shrunk.
                    _lines.Add(New Line(currentFirstItemInLineIndex, i, currentLineDimension, lineWidth))
                    ' A new row starts already holding the item that overflowed, with no leading
                    ' gap.
                    currentLineDimension = childSize
                    currentFirstItemInLineIndex = i
                Else
                    ' The current item can fit horizontally. Resize current line.
                    currentLineDimension.Width += childSize.Width +
                                                  If(i = currentFirstItemInLineIndex, 0, MinHorizontalSpaceBetweenItems)
                    currentLineDimension.Height = Math.Max(childSize.Height, currentLineDimension.Height)
                End If
            Next

            ' Add the last line to the lines array.
            _lines.Add(New Line(currentFirstItemInLineIndex, children.Count, currentLineDimension, lineWidth))
        End Sub

        Private Function MeasureLines(verticalSpaceBetweenItems As Double) As Size
            Dim panelSize As New Size()
            ' Width is the widest row; height is the row heights plus one gap between each pair of
            ' rows, e.g. rows 20 and 30 high with a gap of 5 give 55.
            Dim maxLineWidth = If(Not _lines.Any(), 0.0, _lines.Max(Function(l) l.Size.Width))
            panelSize.Width = Math.Max(maxLineWidth, panelSize.Width)
            Dim linesHeight = _lines.Sum(Function(l) l.Size.Height)
            Dim verticalSpacing = verticalSpaceBetweenItems * Math.Max(0, (_lines.Count - 1))
            panelSize.Height = linesHeight + verticalSpacing
            Return panelSize
        End Function

        Private Sub ArrangeLines(horizontalBonusSpaceBetweenItems As Double, verticalSpaceBetweenItems As Double)
            Dim currentVerticalOffset = 0.0
            For Each currentLine In _lines
                ArrangeLine(currentVerticalOffset, currentLine.Size, currentLine.AvailableWidth,
                    currentLine.FirstItemIndex, currentLine.FirstItemInNextLineIndex, horizontalBonusSpaceBetweenItems)
                ' Each row starts below the previous row's tallest item plus the fixed gap,
                ' matching the height MeasureLines reported.
                currentVerticalOffset += currentLine.Size.Height + verticalSpaceBetweenItems
            Next
        End Sub

#End Region

#Region "Space between items"

        ''' <summary>
        ''' Only Stretch gets extra spacing. One bonus is applied to every row, taken as the
        ''' smallest per-item spare width among the rows so the fullest row still fits. For example,
        ''' 60 spare over 3 items and 10 spare over 2 items give min(20, 5) = 5.
        ''' </summary>
        Private Function ComputeBonusSpaceBetweenItems() As Double
            If HorizontalContentAlignment <> System.Windows.HorizontalAlignment.Stretch Then
                Return 0
            Else
                If Not _lines.Any() Then Return 0
                Return _lines.Min(Function(l) l.BonusSpaceLeftBetweenItems())
            End If
        End Function

#End Region

#Region "Line arrangement"

        'arrange a visual line
        Private Sub ArrangeLine(top As Double, lineSize As Size, availableWidth As Double, firstItemInLineIndex As Integer,
            firstItemInNextLineIndex As Integer, horizontalBonusSpaceBetweenItems As Double)
            Dim left = GetLeftPositionOfFirstItem(availableWidth, lineSize, horizontalBonusSpaceBetweenItems)
            For i As Integer = firstItemInLineIndex To firstItemInNextLineIndex - 1
                Dim child = InternalChildren(i)
                child.Arrange(New Rect(left, top, child.DesiredSize.Width, lineSize.Height))
                ' Children get their desired width but the full row height. The step to the next
                ' item adds the bonus and the minimum gap and passes through CInt, which rounds to
                ' a whole number (halves to even), so each step is an integer.
                left += CInt(child.DesiredSize.Width + horizontalBonusSpaceBetweenItems + MinHorizontalSpaceBetweenItems)
            Next
        End Sub

        Private Function GetLeftPositionOfFirstItem(availableWidth As Double, lineSize As Size,
            horizontalBonusSpaceBetweenItems As Double) As Integer
            ' Center and Right derive the start from the row's spare width: 300 available and a
            ' row 240 wide start at 30 centered or 60 right-aligned. Stretch offsets by half the
            ' bonus instead.
            Select Case HorizontalContentAlignment
                Case System.Windows.HorizontalAlignment.Center
                    Return CInt(((availableWidth - lineSize.Width) / 2))
                Case System.Windows.HorizontalAlignment.Right
                    Return CInt((availableWidth - lineSize.Width))
                Case System.Windows.HorizontalAlignment.Stretch
                    Return CInt(horizontalBonusSpaceBetweenItems / 2)
                Case System.Windows.HorizontalAlignment.Left
                    Return 0
                Case Else
                    ' Any value outside the four HorizontalAlignment members throws.
                    Throw New ArgumentOutOfRangeException()
            End Select
        End Function

#End Region

#Region "Private classes"

        ''' <summary>
        ''' Immutable description of one row. FirstItemInNextLineIndex is exclusive, Size covers the
        ''' items and the gaps between them, and AvailableWidth is the panel width the row was
        ''' broken against.
        ''' </summary>
        Private Structure Line
            Public ReadOnly FirstItemIndex As Integer
            Public ReadOnly FirstItemInNextLineIndex As Integer
            Public ReadOnly Size As Size
            Public ReadOnly AvailableWidth As Double

            Public Sub New(lineFirstItemIndex As Integer, firstItemNoLongerInLineIndex As Integer, lineSize As Size, lineAvailableWidth As Double)
                FirstItemIndex = lineFirstItemIndex
                FirstItemInNextLineIndex = firstItemNoLongerInLineIndex
                Size = lineSize
                AvailableWidth = lineAvailableWidth
            End Sub

            Public Function BonusSpaceLeftBetweenItems() As Double
                ' Clamping the count to 1 keeps an empty row [0,0) from dividing by zero. Negative
                ' spare width, from an item wider than the panel, is clamped to 0.
                Dim itemsCount = Math.Max((FirstItemInNextLineIndex - FirstItemIndex), 1)
                Dim horizontalBonusSpace = Math.Max(AvailableWidth - Size.Width, 0.0)
                Return horizontalBonusSpace / itemsCount
            End Function
        End Structure

#End Region
    End Class
End Namespace
