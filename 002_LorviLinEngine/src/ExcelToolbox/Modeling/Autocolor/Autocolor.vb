Imports Fn = Microsoft.Office.Interop.Excel
Imports LorviLin.Common
Imports LorviLin.Common.Language

Namespace ExcelToolbox.Modeling.Autocolor
    ''' <summary>
    ''' Colours the cells of a range after what they hold (numbers, dates, formulas, links and
    ''' plugs, on this sheet or elsewhere) with the styles of AutocolorSettings, and takes those
    ''' colours off again.
    ''' </summary>
    Public Class Autocolor
        Private Const LargeRangeCellCount As Long = 50000
        Private Shared _instance As Autocolor

        Public Shared Function GetInstance() As Autocolor
            If _instance Is Nothing Then _instance = New Autocolor()
            Return _instance
        End Function

        ''' <summary>
        ''' The user's answer, for the update under way, to uncolouring a large range; Nothing
        ''' until asked, and set back to Nothing when the update ends.
        ''' </summary>
        Public Property UserAgreesToUncolorLargeRangesDuringThisSingleOrMultipleUpdate As Boolean?

        ''' <summary>Colours each cell of the range that has a style; returns the cells coloured.</summary>
        Public Function Color(range As Fn.Range) As List(Of Fn.Range)
            Dim settings = AutocolorSettings.Instance
            Dim coloured As New List(Of Fn.Range)
            For Each cell As Fn.Range In range.Cells
                Dim style = settings.GetStyle(GetStyleOf(cell, settings))
                If style Is Nothing Then Continue For
                style.ApplyTo(New AutocolorCell(cell))
                coloured.Add(cell)
            Next
            Return coloured
        End Function

        ''' <summary>
        ''' Gives back the default colours to each cell that shows an autocolor style; returns
        ''' those cells. A large range is uncoloured only once the user agreed, when asked to ask.
        ''' </summary>
        Public Function Uncolor(range As Fn.Range, askUserIfLarge As Boolean, Optional refresh As Action = Nothing) As List(Of Fn.Range)
            Dim uncoloured As New List(Of Fn.Range)
            If askUserIfLarge AndAlso CLng(range.CountLarge) > LargeRangeCellCount AndAlso Not UserAgreesToUncolorLargeRange() Then Return uncoloured
            Dim settings = AutocolorSettings.Instance
            Dim styles = settings.GetAllStyles().ToList()
            For Each cell As Fn.Range In range.Cells
                Dim autocolorCell As New AutocolorCell(cell)
                If styles.Any(Function(style) style.IsAppliedTo(autocolorCell)) Then
                    settings.[Default].ApplyTo(autocolorCell)
                    uncoloured.Add(cell)
                End If
                refresh?.Invoke()
            Next
            Return uncoloured
        End Function

        Private Function UserAgreesToUncolorLargeRange() As Boolean
            If Not UserAgreesToUncolorLargeRangesDuringThisSingleOrMultipleUpdate.HasValue Then
                UserAgreesToUncolorLargeRangesDuringThisSingleOrMultipleUpdate =
                    UserDialog.ShowMsgBox(String.Format(Messages.Instance.Excel.LargeRangeWarning, LargeRangeCellCount),
                                          MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, Messages.Instance.Common.TitleWarning) = MsgBoxResult.Yes
            End If
            Return UserAgreesToUncolorLargeRangesDuringThisSingleOrMultipleUpdate.Value
        End Function

        ''' <summary>What a cell holds decides its style: a formula by what it refers to, else a date or a number.</summary>
        Friend Shared Function GetStyleOf(cell As Fn.Range, settings As AutocolorSettings) As AutocolorStyleEnum
            If CBool(cell.HasFormula) Then
                If Not settings.colorFormula Then Return AutocolorStyleEnum.None
                Return New AutocolorStyleFormulaFinder(cell, settings).GetStyle()
            End If
            Dim value = cell.Value
            If TypeOf value Is Date Then Return If(settings.colorDateOrTime, AutocolorStyleEnum.DateOrTime, AutocolorStyleEnum.None)
            If value IsNot Nothing AndAlso Not TypeOf value Is String AndAlso Not TypeOf value Is Boolean AndAlso IsNumeric(value) Then
                Return If(settings.colorNumeric, AutocolorStyleEnum.Numeric, AutocolorStyleEnum.None)
            End If
            Return AutocolorStyleEnum.None
        End Function
    End Class
End Namespace
