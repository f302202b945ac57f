' Represents a parenthesised or otherwise grouped piece of a formula as a tree node. On
' construction it evaluates the block's non-localized text on the block's worksheet. Its children
' are the precedents parsed from that block text, built on first request and then cached. Display
' and focus behaviour come from the block's text or are passed on to the parent, so a non-null
' parent is required.
Imports LorviLin.Common
Imports LorviLin.Engine.Tools.Excel.FormulaAnalysis

Namespace ExcelToolbox.Modeling.SmartTrack

    Public Class BlockNode
        Implements INode

        ''' <summary>
        ''' Keeps its default empty state when the block lives in a closed workbook, because
        ''' evaluation is skipped.
        ''' </summary>
        Private ReadOnly _nodeValue As New NodeValue()
        Private ReadOnly _parent As INode
        Private ReadOnly _block As Block
        Private _children As List(Of INode)

        Public ReadOnly Property PositionInParentFormula As SubStringPosition Implements INode.PositionInParentFormula
            Get
                ' A new position object is built from the block on each read.
                Return New SubStringPosition(_block)
            End Get
        End Property

        Public Sub New(block As Block, parent As INode)
            _parent = parent
            _block = block
            ' Blocks inside a closed workbook are not evaluated, since Evaluate cannot resolve
            ' them.
            If block.IsInClosedWorkBook Then Return
            ' The parent's value is passed so that an error code identical to the parent's reuses
            ' the parent's text instead of a new error message.
            _nodeValue.ComputeFromFormula(_block.TextInNotLocalizedFormula, _block.ParentWorksheet, _parent.DisplayValue)
        End Sub

        Private ReadOnly Property INode_Icon As Icon Implements INode.Icon
            Get
                ' The array icon appears only when evaluation produced an array.
                If _nodeValue.IsArray Then
                    Return Icon.Array
                End If
                Return Icon.None
            End Get
        End Property

        Private ReadOnly Property INode_DisplayFormula As String Implements INode.DisplayFormula
            Get
                ' The localized block text serves as both the formula and the address shown for
                ' this node.
                Return _block.TextInFormula
            End Get
        End Property

        Private ReadOnly Property INode_DisplayAddress As String Implements INode.DisplayAddress
            Get
                Return _block.TextInFormula
            End Get
        End Property

        Private ReadOnly Property INode_DisplayValue As NodeValue Implements INode.DisplayValue
            Get
                Return _nodeValue
            End Get
        End Property

        Private ReadOnly Property INode_DisplayName As String Implements INode.DisplayName
            Get
                Return Nothing
            End Get
        End Property

        Private Function INode_Focus() As RefreshScenario Implements INode.Focus
            ' Selecting a block navigates to the parent's location and returns whatever refresh
            ' the parent asks for.
            Return _parent.Focus()
        End Function

        Private Function INode_Children() As IEnumerable(Of INode) Implements INode.Children
            ' Children are parsed once and then cached, so later changes to the formula are not
            ' reflected until the node is rebuilt.
            If _children Is Nothing Then
                _children = GetChildren()
            End If
            Return _children
        End Function

        Private Function GetChildren() As List(Of INode)
            ' Both the localized and non-localized texts are passed: one is for display and the
            ' other for evaluation and parsing.
            Return PrecedentNodeProvider.GetNodes(_block.TextInFormula, _block.TextInNotLocalizedFormula, _block.ParentWorksheet, Me)
        End Function
    End Class

End Namespace
