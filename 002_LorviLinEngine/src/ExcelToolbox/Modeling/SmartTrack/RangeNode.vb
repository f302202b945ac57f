' Base tree node for an Excel range. The constructor captures the range's address, its single-cell
' local formula, its value and its first visible name. Children are the precedents of the range's
' formula, built on first request and cached. Focusing shows the range's sheet, activates its
' workbook, scrolls to and selects the range, and then restores the visibility of the other
' sheets. Subclasses override GetChildren, Focus and the display properties to change what a node
' shows or expands into.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.ExcelToolbox.Modeling.Movement
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Excel
Imports LorviLin.Engine.Tools.Excel.FormulaAnalysis
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Modeling.SmartTrack

    Public Class RangeNode
        Implements INode
        Private ReadOnly _range As Range
        Protected ReadOnly NodeValue As New NodeValue
        Private _children As List(Of INode)
        Protected _displayAddress As String
        Protected _icon As Icon
        Protected _formula As String

        Public Sub New(range As Range, parent As INode)
            ' This assigns the backing field of the read-only auto-property Parent.
            _Parent = parent
            _icon = Icon.None
            _range = range
            ' A Nothing range leaves the address, formula, name and value at their defaults, and
            ' subclasses check for this state.
            If range Is Nothing Then Return
            ' The relative A1 style gives "B3" rather than "$B$3", whatever the application's
            ' reference style.
            _displayAddress = _range.Address(False, False, XlReferenceStyle.xlA1)
            _formula = GetFormulaLocalIfAny(_range)
            NodeValue.ComputeFromRange(_range)
            DisplayName = TryGetFirstVisibleName(_range)
        End Sub

        Private Function INode_Children() As IEnumerable(Of INode) Implements INode.Children
            If _children Is Nothing Then
                ' Children are computed once per node, so the tree does not see workbook edits
                ' made after expansion.
                _children = GetChildren()
            End If
            Return _children
        End Function

        Protected Overridable Function GetChildren() As List(Of INode)
            If RangeNullOrDoesNotExists(_range) Then Return New List(Of INode)
            Return PrecedentNodeProvider.GetNodes(_range, Me)
        End Function

        Protected ReadOnly Property Range As Range
            Get
                Return _range
            End Get
        End Property

        Protected ReadOnly Property Parent As INode

        Protected Overridable ReadOnly Property PositionInParentFormula As SubStringPosition Implements INode.PositionInParentFormula
            Get
                Return Nothing
            End Get
        End Property

        Protected Overridable Function Focus() As RefreshScenario
            If _range IsNot Nothing Then
                ' The sheet is made visible before navigation because a hidden sheet cannot be
                ' activated. The other sheets are restored only afterwards.
                EnsureSheetVisibility()
                EnsureRangeVisibilityAndFocus(_range)
                RestoreOtherSheetVisibility()
            End If
            ' Navigation never asks the tree to refresh.
            Return RefreshScenario.Nothing
        End Function

        Private Function INode_Focus() As RefreshScenario Implements INode.Focus
            Return Focus()
        End Function

        Private Sub EnsureSheetVisibility()
            Dim sheet As Worksheet = TryGetWorksheet()

            If sheet IsNot Nothing Then
                PaneViewModel.SheetVisibilitySwitcher.EnsureWorkSheetVisibility(sheet)
            End If
        End Sub

        Private Sub RestoreOtherSheetVisibility()
            Dim sheet As Worksheet = TryGetWorksheet()

            If sheet IsNot Nothing Then
                PaneViewModel.SheetVisibilitySwitcher.RestoreAllWorksheetsVisibilityButMine(sheet)
            End If
        End Sub

        Private Function TryGetWorksheet() As Worksheet
            Try
                ' Reading Worksheet throws when the range is Nothing or its object is gone, and
                ' Nothing is returned in that case.
                Return _range.Worksheet
            Catch
                Return Nothing
            End Try
        End Function

        Protected Overridable ReadOnly Property DisplayAddress As String Implements INode.DisplayAddress
            Get
                Return _displayAddress
            End Get
        End Property

        Private ReadOnly Property Icon As Icon Implements INode.Icon
            Get
                Return _icon
            End Get
        End Property

        Protected Overridable ReadOnly Property DisplayFormula As String Implements INode.DisplayFormula
            Get
                Return _formula
            End Get
        End Property


        Protected ReadOnly Property DisplayValue As NodeValue Implements INode.DisplayValue
            Get
                Return NodeValue
            End Get
        End Property

        Private ReadOnly Property DisplayName As String Implements INode.DisplayName

        Private Shared Sub EnsureRangeVisibilityAndFocus(rng As Range)
            If RangeNullOrDoesNotExists(rng) Then
                ' A missing range surfaces as a user-facing localized error instead of a COM
                ' exception.
                Throw New ErrorMessageException(Messages.Instance.Excel.Modeling.SmartTrack.CannotNavigateTorange)
            End If
            Dim app As Application = rng.Application
            ' The workbook is activated first so that Goto acts in the window that holds the
            ' range.
            EnsureWorkbookFocus(app, rng)
            RangeVisibilitySwitcher.EnsurePartialVisibility(rng, False)
            FocusSheetAndRange(app, rng)
        End Sub

        Private Shared Function GetFormulaLocalIfAny(rng As Range) As String
            ' OrElse short-circuits, so HasFormula is converted only for a single cell, where it
            ' is a plain Boolean.
            If rng.TryCount > 1 OrElse CBool(rng.HasFormula) = False Then Return Nothing
            Return rng.FormulaLocal
        End Function

        Private Shared Sub FocusSheetAndRange(app As Application, rng As Range)
            Try
                ' Goto failures are ignored, because by this point the workbook and sheet are
                ' already shown.
                app.Goto(rng)
            Catch
            End Try
        End Sub

        Private Shared Sub EnsureWorkbookFocus(app As Application, range As Range)
            Dim rangeWB As Workbook = range.ParentWorkbook()
            Dim activeWb As Workbook = app.ActiveWorkbook
            ' Workbooks are compared by reference, and nothing is done when the range's workbook
            ' is already active.
            If rangeWB Is activeWb Then Return

            ' Activating another workbook takes focus away from the tree view, so focus is handed
            ' back right after.
            rangeWB.Activate()

            'Bug DE18603
            SmartTrackHostForm.ForceTreeViewFocus()
        End Sub

        Protected Shared Function RangeNullOrDoesNotExists(rng As Range) As Boolean
            Dim addr As String
            Try
                ' Any exception from reading Address, whether from a Nothing range or a deleted
                ' one, counts as missing.
                addr = rng.Address
                Return False
            Catch
                Return True
            End Try
        End Function

        Private Shared Function TryGetFirstVisibleName(range As Range) As String
            Try
                ' Range.Name throws when no name covers the range. That case and a hidden name
                ' both give an empty string.
                Dim name As Microsoft.Office.Interop.Excel.Name = range.Name
                If name.Visible Then Return name.Name
            Catch
            End Try

            Return ""
        End Function
    End Class

End Namespace
