' Breaks an Excel cell formula into located text fragments and lazily turns them into precedent
' and block objects. FormulaPart records where a piece of text starts in the formula string.
' BlockFormulaPart adds the inner text and a movable start. PrecedentFormulaPart adds workbook
' name, path and the two ends of a 3D sheet range. FormulaAnalysis parses both the localized and
' the invariant formula with FormulaRegex. It builds Precedent objects from the localized parts
' and Block objects by pairing localized and invariant blocks by index.
Imports Microsoft.Office.Interop.Excel

Namespace Tools.Excel.FormulaAnalysis

    Public Class FormulaPart
        Protected _positionInFormula As Integer

        Public ReadOnly Property TextInFormula As String

        Public Sub New(positionInFormula As Integer, addressInFormula As String)
            Me.TextInFormula = addressInFormula
            Me._positionInFormula = positionInFormula
        End Sub

        Public ReadOnly Property PositionInFomula As Integer
            Get
                Return Me._positionInFormula
            End Get
        End Property

        ''' <summary>
        ''' True when the other part's span lies inside this one, inclusive at both ends. For
        ''' example, this at 1 with length 5 ends at 6, and other at 3 with length 2 ends at 5, so
        ''' it is contained. Identical spans also count as contained.
        ''' </summary>
        Public Function Contains(formulaPart As FormulaPart) As Boolean
            Dim otherEnd As Integer = formulaPart.PositionInFomula + formulaPart.TextInFormula.Length
            Dim thisEnd As Integer = PositionInFomula + TextInFormula.Length
            Return formulaPart.PositionInFomula >= PositionInFomula AndAlso otherEnd <= thisEnd
        End Function
    End Class

    Public Class BlockFormulaPart
        Inherits FormulaPart

        Public ReadOnly Property Inside As String

        Public Sub New(positionInFormula As Integer, addressInFormula As String, inside As String)
            MyBase.New(positionInFormula, addressInFormula)
            Me.Inside = inside
        End Sub

        ''' <summary>
        ''' Only the start moves; the text is unchanged, so later Contains checks use the shifted
        ''' span. A negative offset moves the part left.
        ''' </summary>
        Public Sub Offset(offset As Integer)
            _positionInFormula += offset
        End Sub
    End Class

    Public Class PrecedentFormulaPart
        Inherits FormulaPart

        ''' <summary>
        ''' These are stored as Object and converted with CStr whenever the matching property is
        ''' read.
        ''' </summary>
        Private ReadOnly _threeDLeft As Object
        Private ReadOnly _threeDRight As Object

        Public ReadOnly Property Bookname As String

        Public ReadOnly Property Path As String

        Public ReadOnly Property ThreeDLeft As String
            Get
                Return CStr(_threeDLeft)
            End Get
        End Property

        Public ReadOnly Property ThreeDRight As String
            Get
                Return CStr(_threeDRight)
            End Get
        End Property

        Public ReadOnly Property ContainsPath As Boolean
            Get
                Return Not String.IsNullOrEmpty(Path)
            End Get
        End Property

        Public ReadOnly Property ContainsBookName As Boolean
            Get
                Return Not String.IsNullOrEmpty(Bookname)
            End Get
        End Property

        ''' <summary>
        ''' The path and book name are joined with no separator added, so a usable full name needs
        ''' the path to end with one already.
        ''' </summary>
        Public ReadOnly Property WbFullName As String
            Get
                Return Path & Bookname
            End Get
        End Property

        ''' <summary>
        ''' A workbook counts as closed whenever the reference text carried a path, whatever the
        ''' workbook's actual state.
        ''' </summary>
        Public ReadOnly Property WbIsClosed As Boolean
            Get
                Return ContainsPath
            End Get
        End Property

        Public Sub New(positionInFormula As Integer, addressInFormula As String, bookname As String, path As String, threeDLeft As String, threeDRight As String)
            MyBase.New(positionInFormula, addressInFormula)
            Me.Bookname = bookname
            Me.Path = path
            _threeDLeft = threeDLeft
            _threeDRight = threeDRight
        End Sub
    End Class


    Public Class FormulaAnalysis

        Friend ReadOnly Property FormulaLocal As String

        Private _precedents As List(Of Precedent)
        Private _blocks As List(Of Block)
        Private _hasExternalLink As Boolean
        Private _isADirectLink As Boolean

        Private ReadOnly _formulaRegex As FormulaRegex
        Private ReadOnly _formulaLocalRegex As FormulaRegex
        Private ReadOnly _cellsheet As Worksheet

        Friend ReadOnly Property Precedents As List(Of Precedent)
            Get
                If _precedents Is Nothing Then
                    ' Precedents come only from the localized formula. Building them also sets
                    ' HasExternalLink and IsADirectLink as a side effect.
                    _precedents = ProcessPrecedents(_cellsheet, _formulaLocalRegex.PrecedentsFormulaParts)
                End If
                Return _precedents
            End Get
        End Property

        Friend ReadOnly Property Blocks As List(Of Block)
            Get
                If _blocks Is Nothing Then
                    ' Localized and invariant blocks are matched by position in their lists. The
                    ' invariant list needs at least as many entries, in the same order, as the
                    ' localized one, or the indexer throws.
                    _blocks = ProcessBlocks(_cellsheet, _formulaRegex.Blocks, _formulaLocalRegex.Blocks)
                End If
                Return _blocks
            End Get
        End Property

        ''' <summary>
        ''' This stays False until Precedents has been read once, because only ProcessPrecedents
        ''' assigns it. IsADirectLink works the same way.
        ''' </summary>
        Friend ReadOnly Property HasExternalLink As Boolean
            Get
                Return _hasExternalLink
            End Get
        End Property

        Friend ReadOnly Property IsADirectLink As Boolean
            Get
                Return _isADirectLink
            End Get
        End Property

        Public Sub New(singleCellWithFormula As Range)
            ' FormulaLocal and Formula are read from the cell, so a multi-cell range would not
            ' give a single formula string here.
            Me.New(CStr(singleCellWithFormula.FormulaLocal), CStr(singleCellWithFormula.Formula), singleCellWithFormula.Worksheet)
        End Sub

        Public Sub New(formulaLocal As String, formula As String, cellSheet As Worksheet)
            Me.FormulaLocal = formulaLocal
            Me._formulaRegex = New FormulaRegex(formula)
            Me._formulaLocalRegex = New FormulaRegex(formulaLocal)
            Me._cellsheet = cellSheet
        End Sub

        Private Function ProcessPrecedents(cellSheet As Worksheet, precedentFormulaParts As List(Of PrecedentFormulaPart)) As List(Of Precedent)
            SetIsADirectLink(FormulaLocal, precedentFormulaParts)

            SetHasExternalLink(precedentFormulaParts)

            Return precedentFormulaParts.Select(Function(precedentCapture) New Precedent(cellSheet, precedentCapture)).ToList()
        End Function

        Private Shared Function ProcessBlocks(cellSheet As Worksheet, notLocalizedBlockParts As List(Of BlockFormulaPart), localBlockParts As List(Of BlockFormulaPart)) As List(Of Block)
            Return localBlockParts.
                        Select(Function(localBlock, index) New Block(cellSheet, localBlock.PositionInFomula, localBlock.TextInFormula, notLocalizedBlockParts(index).TextInFormula)).
                        ToList()
        End Function

        Private Sub SetHasExternalLink(precedentFormulaParts As List(Of PrecedentFormulaPart))
            ' Any part naming a workbook makes the formula external, whether or not a path is
            ' present.
            _hasExternalLink = precedentFormulaParts.Any(Function(c) c.ContainsBookName)
        End Sub

        Private Sub SetIsADirectLink(formula As String, precedentFormulaParts As List(Of PrecedentFormulaPart))
            ' AndAlso checks the count first, so Single only runs when exactly one part exists.
            ' For example, "=Sheet2!A1" with part text "Sheet2!A1" gives True, while
            ' "=Sheet2!A1+1" gives False.
            _isADirectLink = precedentFormulaParts.Count = 1 AndAlso formula = $"={precedentFormulaParts.Single.TextInFormula}"
        End Sub

    End Class

End Namespace
