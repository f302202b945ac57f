' Holds the outcome of a PowerPoint check with the selection captured at that time. Shapes, text,
' slides, hyperlinks and the raw selection are all read through one SelectionRangesWrapper.
' InitializeRangeSelection creates that wrapper. Until then each accessor returns Nothing and each
' query returns False.
Imports LorviLin.Engine.PowerPoint.SelectionWrapping
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers

Public Structure PowerpointEngineCheckResult
    Public CheckResult As Boolean
    Public Property SelectionRanges As ISelectionRangesWrapper
    Public ReadOnly Property SelectedShapes() As Microsoft.Office.Interop.PowerPoint.ShapeRange
        Get
            Return SelectionRanges?.ShapeRange
        End Get
    End Property
    Public ReadOnly Property SelectedTextRange() As Microsoft.Office.Interop.PowerPoint.TextRange
        Get
            Return SelectionRanges?.TextRange
        End Get
    End Property
    Public ReadOnly Property SelectedSlides() As Microsoft.Office.Interop.PowerPoint.SlideRange
        Get
            Return SelectionRanges?.SlideRange
        End Get
    End Property

    Public ReadOnly Property SelectedHyperlinks() As List(Of PptHyperlinkWrapper)
        Get
            Return SelectionRanges?.HyperLinks
        End Get
    End Property

    Public Property ErrorMessage As String
    Public ReadOnly Property Selection() As Microsoft.Office.Interop.PowerPoint.Selection
        Get
            Return SelectionRanges?.Selection
        End Get
    End Property

    ''' <summary>
    ''' Starts with no captured selection and an empty error message.
    ''' </summary>
    Public Sub New(ByVal res As Boolean)
        CheckResult = res
        SelectionRanges = Nothing
        ErrorMessage = String.Empty
    End Sub


    ''' <summary>
    ''' Only the first non-Nothing selection is wrapped, and later calls keep it. Being a structure,
    ''' calling this on a copy leaves the original unchanged.
    ''' </summary>
    Public Sub InitializeRangeSelection(ByVal windowSelection As Microsoft.Office.Interop.PowerPoint.Selection)
        If SelectionRanges IsNot Nothing Then
            Return
        End If
        If windowSelection Is Nothing Then
            Return
        End If

        SelectionRanges = New SelectionRangesWrapper(windowSelection)
    End Sub

    ''' <summary>
    ''' Each getter reads through the wrapper, so the wrapper's slide and shape ranges are passed to
    ''' NaR; with no wrapper both arguments are Nothing.
    ''' </summary>
    Public Sub Release()
        ToolsPpt.NaR(Me.SelectedSlides)
        ToolsPpt.NaR(Me.SelectedShapes)
    End Sub

    Public Function IsSelectionShapeRange() As Boolean
        ' The null-conditional yields Nothing when no wrapper exists, and If then falls back to
        ' False.
        Return If(SelectionRanges?.IsSelectionShapeRange(), False)
    End Function

    Public Function HasSelectionShapeRange() As Boolean
        Return If(SelectionRanges?.HasShapeRange(), False)
    End Function

    Public Function HasSelectionGroupShape() As Boolean
        Return If(SelectionRanges?.HasGroupShape(), False)
    End Function

    Public Function IsSelectionText() As Boolean
        ' Without a wrapper, the comparison with Nothing yields Nothing, so If returns False.
        Return If(SelectionRanges?.Type = SelectionRangesType.Text, False)
    End Function

End Structure
