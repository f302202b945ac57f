' Models one reference found in a formula: a cell or range, a defined name, a 3D reference, or a
' reference into a closed workbook. Names are looked up lazily and cached. A name node evaluates
' and displays the name's definition, and its children are parsed from it. 3D references pass
' child building to ThreeDNodeProvider, and all other references fall back to the range's own
' formula precedents. Focusing a node in a closed workbook tries once to open that workbook.
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.Excel.XlDirection
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Excel.FormulaAnalysis
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Modeling.SmartTrack

    Public Class FormulaPrecedentNode
        Inherits RangeNode
        Private ReadOnly _precedent As Precedent
        ''' <summary>
        ''' Guards against retrying the open after the first attempt has been made.
        ''' </summary>
        Private _alreadyTriedToOpen As Boolean
        ''' <summary>
        ''' Cached name lookup. It stays Nothing when no name matches.
        ''' </summary>
        Private _Name As Name
        ''' <summary>
        ''' Tri-state cache, where no value means the name lookup has not run yet.
        ''' </summary>
        Private _isAName As Boolean?

        Public Sub New(prec As Precedent, parent As INode)
            MyBase.New(prec.Range, parent)
            ' This must be set before IsAName is read, because the name lookup uses the
            ' precedent's worksheet and text.
            _precedent = prec

            If IsAName Then
                ' A null display value means the base constructor stopped early on a Nothing
                ' range, so the name's definition is evaluated instead.
                If NodeValue.DisplayValue Is Nothing Then NodeValue.ComputeFromFormula(Name.RefersTo, ParentWorksheet, parent.DisplayValue)
                _formula = Name.RefersToLocal
            End If

            SetIcon()
        End Sub

        Private Sub SetIcon()
            ' The closed-workbook icon takes precedence over the 3D icon; otherwise the base
            ' default of none remains.
            If _precedent.IsInClosedWorkbook Then
                _icon = Icon.ClosedWorkbook
            Else
                If Is3DRef Then _icon = Icon.Array
            End If
        End Sub

        Private ReadOnly Property ParentWorksheet As Worksheet
            Get
                Return _precedent.ParentWorksheet
            End Get
        End Property

        Private ReadOnly Property Is3DRef As Boolean
            Get
                ' A reference is treated as 3D when its workbook is open, it is not a name, and it
                ' still resolved to no single range.
                Return (Not _precedent.IsInClosedWorkbook) AndAlso Not IsAName AndAlso _precedent.Range Is Nothing
            End Get
        End Property

        Private ReadOnly Property Name As Name
            Get
                If _Name Is Nothing Then _Name = GetName(ParentWorksheet, _precedent.TextInFormula)
                Return _Name
            End Get
        End Property

        Private Shared Function GetName(worksheet As Worksheet, name As String) As Name
            Try
                ' Workbook-level names are tried first and sheet-level names second. Names.Item
                ' throws when nothing matches, so each miss is swallowed.
                Dim wb As Workbook = worksheet.Parent
                Return wb.Names.Item(name)
            Catch
            End Try
            Try
                Return worksheet.Names.Item(name)
            Catch
            End Try
            Return Nothing
        End Function

        Protected Overrides Function GetChildren() As List(Of INode)
            ' A name's children come from parsing its definition, in localized form for display
            ' and invariant form for evaluation.
            If IsAName Then Return PrecedentNodeProvider.GetNodes(Name.RefersToLocal, Name.RefersTo, ParentWorksheet, Me)
            If Is3DRef Then Return ThreeDNodeProvider.GetNodes(_precedent, Me)
            Return MyBase.GetChildren()
        End Function

        Private ReadOnly Property IsAName As Boolean
            Get
                If Not _isAName.HasValue Then _isAName = Name IsNot Nothing
                Return _isAName
            End Get
        End Property

        ''' <summary>
        ''' This function will try to open the Wb if Closed, and will change the icon of the Node to a "Broken link" if can't open Wb
        ''' </summary>
        ''' <returns>The action that should be done after clicking on the node: Tree refresh, Node refresh or Do nothing</returns>
        Protected Overrides Function Focus() As RefreshScenario
            ' On success the whole tree is refreshed, since references into the newly opened
            ' workbook now resolve. On failure the node switches to a broken-link icon and only
            ' itself is redrawn.
            If _precedent.IsInClosedWorkbook() Then
                Dim openWorkbookWithSuccess As Boolean = TryToOpenWorkbookIfNeeded()

                If openWorkbookWithSuccess Then
                    Return RefreshScenario.Tree
                Else
                    _icon = Icon.BrokenLink
                    Return RefreshScenario.Node
                End If
            Else
                Return MyBase.Focus()
            End If
        End Function

        ''' <summary>
        ''' Address that will be displayed as in the tree
        ''' </summary>
        Protected Overrides ReadOnly Property DisplayAddress As String
            Get
                ' Shows the reference exactly as written in the formula, for example a name or a
                ' sheet-qualified address, rather than the range's own address.
                Return _precedent.TextInFormula
            End Get
        End Property

        Private Function TryToOpenWorkbookIfNeeded() As Boolean
            ' Only the first call tries to open the workbook. Later clicks after a failure return
            ' False at once and keep the broken-link icon.
            If Not _alreadyTriedToOpen Then
                _alreadyTriedToOpen = True
                Return TryToOpenWorkbook()
            End If
            Return False
        End Function

        Private Function TryToOpenWorkbook() As Boolean
            Dim app As Application = Engine.Excel.Application
            Dim isDisplayAlertsOn As Boolean = app.DisplayAlerts

            Try
                ' Alerts are turned off so that Excel prompts do not block the open. The Finally
                ' block restores the user's setting whether the open succeeds or fails.
                app.DisplayAlerts = False
                app.Workbooks.Open(_precedent.WbFullnameIfClosed)
                Return True
            Catch ex As Exception
                Log.Error("SmartTrack couldn't open Wb because:", ex)
                Return False
            Finally
                app.DisplayAlerts = isDisplayAlertsOn
            End Try
        End Function

        Protected Overrides ReadOnly Property PositionInParentFormula As SubStringPosition
            Get
                Return New SubStringPosition(_precedent)
            End Get
        End Property
    End Class

End Namespace
