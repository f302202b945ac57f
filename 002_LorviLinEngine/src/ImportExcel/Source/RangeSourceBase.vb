Imports Microsoft.Office.Interop.Excel

Namespace ImportExcel.Source
    ''' <summary>
    ''' A source that is a range of a worksheet (its picture, its text, its values). The export is
    ''' recorded in a workbook name over the range.
    ''' </summary>
    Public MustInherit Class RangeSourceBase
        Inherits ImportSource

        Public Property Rng As Range

        Protected Sub New(rng As Range, id As ExportID)
            MyBase.New(CType(rng.Worksheet.Parent, Workbook), id)
            Me.Rng = rng
            Name = SourceDetails
        End Sub

        Public Overrides ReadOnly Property Width As Double
            Get
                Return CDbl(Rng.Width)
            End Get
        End Property

        Public Overrides ReadOnly Property SheetName As String
            Get
                Return Rng.Worksheet.Name
            End Get
        End Property

        Public Overrides ReadOnly Property SheetId As String
            Get
                Return GetWorksheetId(Rng.Worksheet)
            End Get
        End Property

        Public Overrides Property SheetVisibility As XlSheetVisibility
            Get
                Return Rng.Worksheet.Visible
            End Get
            Set(value As XlSheetVisibility)
                Rng.Worksheet.Visible = value
            End Set
        End Property

        ''' <summary>All its rows or all its columns are hidden (Excel reads mixed states as DBNull).</summary>
        Public Overrides ReadOnly Property IsRangeTotallyHidden As Boolean
            Get
                Dim rowsHidden = Rng.EntireRow.Hidden
                Dim columnsHidden = Rng.EntireColumn.Hidden
                Return (TypeOf rowsHidden Is Boolean AndAlso CBool(rowsHidden)) OrElse (TypeOf columnsHidden Is Boolean AndAlso CBool(columnsHidden))
            End Get
        End Property

        ''' <summary>A range whose cells were deleted can no longer give its address.</summary>
        Public Overrides ReadOnly Property DeletedByUser As Boolean
            Get
                If Rng Is Nothing Then Return True
                Try
                    Dim unused = Rng.Address
                Catch
                    Return True
                End Try
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property SourceDetails As String
            Get
                Return $"{Rng.Worksheet.Name}!{Rng.Address(False, False)}"
            End Get
        End Property

        Public Overrides Sub Activate()
            ' As for charts, a failed activation is ignored.
            Try
                If Wb IsNot Application.ActiveWorkbook Then Wb.Activate()
                Rng.Worksheet.Activate()
                Rng.Select()
            Catch
            End Try
        End Sub

        Public Overrides Function ProtectionAllowsUpdate() As Boolean
            Return Not Rng.Worksheet.ProtectContents
        End Function

        Public Overrides Function ProtectionAllowsExport() As Boolean
            Return ProtectionAllowsUpdate()
        End Function

        Public Overrides Sub RecordExport(Optional newUid2 As String = "")
            _exportId = ExportID.SaveExport(Rng, SourceType, newUid2, InitialRangeState, SourceInfo.NoResizeOnUpdate, SourceInfo.AdditionalData)
        End Sub

        ''' <summary>Deletes the workbook names that record this export.</summary>
        Public Overrides Sub UnrecordExport()
            For Each exportName In Wb.Names.Cast(Of Name)().Where(Function(n) n.Name.Contains(SourceInfo.Uid)).ToList()
                exportName.Delete()
            Next
        End Sub

        ''' <summary>A range hidden as a whole is shown again, so that its picture is not empty.</summary>
        ''' <summary>True when every row (or every column) of the collection is hidden.</summary>
        Friend Shared Function IsCollectionHidden(collection As Range) As Boolean
            Dim hidden = collection.Hidden
            Return TypeOf hidden Is Boolean AndAlso CBool(hidden)
        End Function

        ''' <summary>Shows the hidden rows and columns of the range, as a visible source needs them.</summary>
        Friend Shared Sub ChangeVisibilitIfUserAgrees(range As Range)
            Tools.Excel.RangeVisibilitySwitcher.EnsureVisibility(range, False)
        End Sub

        Public Overrides Sub AskToMakeRangeVisibleIfNeeded()
            If IsRangeTotallyHidden Then Tools.Excel.RangeVisibilitySwitcher.EnsureVisibility(Rng, False)
        End Sub

        ''' <summary>A range holds no drawing object to show.</summary>
        Public Overrides Sub EnableDrawingObjectsDisplayIfNeeded()
        End Sub

        Protected Overrides Sub SpecificDispose()
            Rng = Nothing
        End Sub

        ''' <summary>The size of a range is its cells': it is not resized for an export.</summary>
        Protected Overrides Function SpecificResizeBeforeExport(newWidth As Single, newHeight As Single) As Boolean
            Return False
        End Function
    End Class
End Namespace
