' Wraps Excel cells so font and fill colours can be recoloured by a list of actions, then put
' back. CellAdapter reads each cell property from the COM range only on first use, caches it, and
' writes to Excel only when a setter gets a different value. RecolorFills and RecolorFonts each
' take the actions of their element type and apply the first one that matches each cell. Before
' changing a cell they record its old value, so Restore can write it back. Each recolorer instance
' serves one Update call followed by one Restore.
Imports LorviLin.Common
Imports Microsoft.Office.Interop

Namespace ImportExcel.Recolor
  Public Class CellAdapter
    Implements IDisposable

    Public Const TransparentPattern As MsExcel.XlPattern = MsExcel.XlPattern.xlPatternNone


    Private ReadOnly Property Cell As MsExcel.Range
    ''' <summary>
    ''' Borders collection of the cell, fetched from the range on first use and released in Dispose.
    ''' </summary>
    Private _cellBordersLazyLoaded As MsExcel.Borders

    Private ReadOnly Property CellBorders As MsExcel.Borders
      Get
        If _cellBordersLazyLoaded Is Nothing Then
          _cellBordersLazyLoaded = Cell.Borders
        End If
        Return _cellBordersLazyLoaded
      End Get
    End Property

    Private _fontColorLoaded As Boolean
    Private _fontColor As Integer

    Public Property FontColor As Integer
      Get
        If Not _fontColorLoaded Then
          _fontColorLoaded = True
          ' The colour comes from the first character only, so a cell with mixed-colour text
          ' reports its leading colour. The setter writes the whole cell font.
          Dim characters = Cell.Characters(1, 1)
          With characters.Font
            _fontColor = .Color
          End With
        End If

        Return _fontColor

      End Get
      Set(value As Integer)
        ' Comparing through the getter loads the cached value first, so an unchanged colour causes
        ' no COM write.
        If FontColor = value Then Return
        _fontColor = value
        With Cell.Font
          .Color = _fontColor
        End With
      End Set
    End Property

    Private _textLengthLoaded As Boolean
    Private _textLength As Integer

    Public ReadOnly Property TextLength As Integer
      Get
        If Not _textLengthLoaded Then
          _textLengthLoaded = True
          ' Text is the displayed text, so the length reflects the cell's formatting, not its raw
          ' value.
          With CStr(Cell.Text)
            _textLength = .Length
          End With
        End If
        Return _textLength
      End Get
    End Property

    Private _fillColorLoaded As Boolean
    Private _fillColor As Integer

    Public Property FillColor As Integer
      Get
        If Not _fillColorLoaded Then
          _fillColorLoaded = True
          With Cell.Interior
            _fillColor = .Color
          End With
        End If
        Return _fillColor
      End Get
      Set(value As Integer)
        If FillColor = value Then Return
        _fillColor = value
        With Cell.Interior
          .Color = _fillColor
        End With
      End Set
    End Property

    Private _noPatternLoaded As Boolean
    Private _pattern As MsExcel.XlPattern

    Public Property Pattern As MsExcel.XlPattern
      Get
        If Not _noPatternLoaded Then
          _noPatternLoaded = True
          With Cell.Interior
            _pattern = .Pattern
          End With
        End If
        Return _pattern
      End Get

      Set(value As MsExcel.XlPattern)
        If Pattern = value Then Return
        ' A pattern change can alter the colour Excel reports for the interior, so the fill colour
        ' is re-read on next access.
        _fillColorLoaded = False
        _pattern = value
        With Cell.Interior
          .Pattern = _pattern
        End With
      End Set
    End Property

    Public ReadOnly Property NoFill() As Boolean
      Get
        Return Pattern = MsExcel.XlPattern.xlPatternNone
      End Get
    End Property

    Private _bordersLoaded As Boolean
    Private ReadOnly _borders As New List(Of BorderAdapter)

    ''' <summary>
    ''' On first access every index in BorderAdapter.BorderIndices is loaded at once. Asking for an
    ''' index outside that set makes Single throw.
    ''' </summary>
    Default Public ReadOnly Property Borders(ByVal index As MsExcel.XlBordersIndex) As BorderAdapter
      Get
        If Not _bordersLoaded Then
          _bordersLoaded = True
          For Each borderIndex In BorderAdapter.BorderIndices
            Dim cellBorder = CellBorders(borderIndex)
            _borders.Add(CreateBorderAdapter(borderIndex, cellBorder))
          Next
        End If

        Return _borders.Single(Function(border) border.Index = index)
      End Get
    End Property

    Private Shared Function CreateBorderAdapter(ByVal index As MsExcel.XlBordersIndex,
                                                ByVal cellBorder As MsExcel.Border) As BorderAdapter
      Dim style As Integer = cellBorder.LineStyle
      ' A border with no line style is treated as transparent, whatever colour Excel reports for
      ' it.
      Dim transparent = style = MsExcel.XlLineStyle.xlLineStyleNone
      Dim rgb = RGBColor.FromOle(cellBorder.Color, transparent)
      Dim border As New BorderAdapter(index, rgb, style, cellBorder.Weight)
      Return border
    End Function

    ''' <summary>
    ''' The border cache must already be filled through the default indexer, otherwise Single finds
    ''' nothing and throws. The adapter is rebuilt from the Excel border after writing, so the cache
    ''' holds the values Excel actually applied.
    ''' </summary>
    Public Sub SetBorderColor(ByVal index As MsExcel.XlBordersIndex, ByVal value As Integer)
      Dim existingBorder = Me._borders.Single(Function(border) border.Index = index)
      If existingBorder.Color.ToOle() = value Then Return
      Dim cellBorder = CellBorders(index)
      cellBorder.Color = value
      Dim newBorder = CreateBorderAdapter(index, cellBorder)
      Me._borders.Remove(existingBorder)
      Me._borders.Add(newBorder)
    End Sub

    Public Sub SetBorderWeight(ByVal index As MsExcel.XlBordersIndex, ByVal value As Integer)
      Dim existingBorder = Me._borders.Single(Function(border) border.Index = index)
      If existingBorder.Weight = value Then Return
      Dim cellBorder = CellBorders(index)
      cellBorder.Weight = value
      Dim newBorder = CreateBorderAdapter(index, cellBorder)
      Me._borders.Remove(existingBorder)
      Me._borders.Add(newBorder)
    End Sub

    Public Sub SetBorderStyle(ByVal index As MsExcel.XlBordersIndex, ByVal value As MsExcel.XlLineStyle)
      Dim existingBorder = Me._borders.Single(Function(border) border.Index = index)
      If existingBorder.Style = value Then Return
      Dim cellBorder = CellBorders(index)
      cellBorder.LineStyle = value
      Dim newBorder = CreateBorderAdapter(index, cellBorder)
      Me._borders.Remove(existingBorder)
      Me._borders.Add(newBorder)
    End Sub

    Public Sub New(ByVal cell As MsExcel.Range)
      Me.Cell = cell
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      ' Under tests the cell may be a plain object, and ReleaseComObject would throw on it.
      If Common.Config.EnvironmentDetector.IsRunningFromTests AndAlso Not Runtime.InteropServices.Marshal.IsComObject(Me.Cell) Then
        Return
      End If

      If Me._cellBordersLazyLoaded IsNot Nothing Then Runtime.InteropServices.Marshal.ReleaseComObject(Me._cellBordersLazyLoaded)
      Runtime.InteropServices.Marshal.ReleaseComObject(Me.Cell)
    End Sub
  End Class

  Public Class RecolorFills
    ''' <summary>
    ''' Each dictionary maps a cell to the value it had before recolouring. Add throws if the same
    ''' adapter is changed twice, so each instance suits one Update pass.
    ''' </summary>
    Private ReadOnly _changedFills, _changedPatterns As New Dictionary(Of CellAdapter, Integer)

    Public Sub Update(ByVal actions As List(Of RecolorAction), ByVal cellAdapters As List(Of CellAdapter))

      Dim fillActions = actions.Where(Function(a) a.ElementType = ElementType.Fill).ToList()
      If Not fillActions.Any() Then Exit Sub
      For Each cellAdapter In cellAdapters
        Dim cellRgb = RGBColor.FromOle(cellAdapter.FillColor, cellAdapter.NoFill)
        ' Only solid fills are recoloured. Patterned or empty interiors are left alone.
        If cellAdapter.Pattern <> MsExcel.XlPattern.xlPatternSolid Then Continue For
        Dim appliableActions = fillActions.Where(Function(act) SourceColorMatch(act, cellRgb))
        If Not appliableActions.Any Then Continue For
        ' Actions are tried in list order, and only the first match counts. An action with no
        ' destination still stops later actions from applying to that cell.
        Dim action = appliableActions.First
        Dim nothingToDo = Not action.DestColor.HasValue
        If nothingToDo Then Continue For
        _changedFills.Add(cellAdapter, cellAdapter.FillColor)
        ' A transparent destination removes the pattern instead of setting a colour. The fill
        ' colour is recorded anyway, and restoring it is a no-op when the cache still holds it.
        If action.DestColor.Value.Transparent Then
          _changedPatterns.Add(cellAdapter, cellAdapter.Pattern)
          cellAdapter.Pattern = CellAdapter.TransparentPattern
        Else
          cellAdapter.FillColor = action.DestColor.Value.ToOle()
        End If
      Next
    End Sub

    ''' <summary>
    ''' An action without a source colour matches every cell.
    ''' </summary>
    Private Shared Function SourceColorMatch(action As RecolorAction, cellRgb As RGBColor) As Boolean
      Return Not action.SourceColor.HasValue OrElse action.SourceColor.HasValue AndAlso _
        cellRgb.Equals(action.SourceColor.Value)
    End Function

    ''' <summary>
    ''' Fill colours are written back before patterns.
    ''' </summary>
    Friend Sub Restore()
      For Each change In Me._changedFills
        Dim cellAdapter = change.Key
        Dim fillColor = change.Value
        cellAdapter.FillColor = fillColor
      Next

      For Each change In Me._changedPatterns
        Dim cellAdapter = change.Key
        Dim pattern = change.Value
        cellAdapter.Pattern = pattern
      Next
    End Sub
  End Class

  Public Class RecolorFonts
    Private ReadOnly _changedfonts As New Dictionary(Of CellAdapter, Integer)

    Public Sub Update(ByVal actions As List(Of RecolorAction), ByVal cellAdapters As List(Of CellAdapter))

      Dim allfonts() = actions.Where(Function(action) action.ElementType = ElementType.Font).ToArray
      If Not allfonts.Any Then Exit Sub
      For Each cellAdapter In cellAdapters
        ' Empty cells have no visible font, so they are skipped.
        If cellAdapter.TextLength = 0 Then Continue For
        Dim fontRgb = RGBColor.FromOle(cellAdapter.FontColor, False)
        ' Example: with actions [A: source red, no destination; B: no source, destination blue], a
        ' red cell matches A first and stays red. A green cell matches only B and turns blue.
        Dim fonts = allfonts.Where(Function(action) ActionIsApplicableToFont(action, fontRgb)).ToList()
        If Not fonts.Any Then Continue For
        Dim nothingToDo = Not fonts.First.DestColor.HasValue
        If nothingToDo Then Continue For
        ' The old colour is the first character's colour, and it is written back to the whole cell
        ' on Restore.
        _changedfonts.Add(cellAdapter, cellAdapter.FontColor)
        cellAdapter.FontColor = fonts.First.DestColor.Value.ToOle
      Next
    End Sub

    ''' <summary>
    ''' Actions whose destination is transparent are never applied to fonts. Actions with no
    ''' destination pass, so they can block later actions.
    ''' </summary>
    Private Shared Function ActionIsApplicableToFont(action As RecolorAction, fontRGB As RGBColor) As Boolean
      Dim sourceIsPainted = Not action.DestColor.HasValue OrElse _
        action.DestColor.HasValue AndAlso Not action.DestColor.Value.Transparent
      ' Nullable Equals compares the wrapped colour when a source colour is present.
      Dim samesourcecolor = Not action.SourceColor.HasValue OrElse action.SourceColor.Equals(fontRGB)
      Return If(Not sourceIsPainted, False, samesourcecolor)
    End Function

    ''' <summary>
    ''' Only cells changed by Update are touched, each set back to its recorded colour.
    ''' </summary>
    Public Sub Restore()
      For Each change In Me._changedfonts
        Dim cellAdapter = change.Key
        Dim fontColor = change.Value
        cellAdapter.FontColor = fontColor
      Next
    End Sub
  End Class
End Namespace
