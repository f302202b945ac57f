Imports System.Drawing
Imports Fn = Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Modeling.Autocolor
    ''' <summary>
    ''' The font colour and fill that autocolor gives one kind of cell. Colours are kept as OLE
    ''' colours so that autocolor.xml stores them; -1 means the automatic font colour, or no fill.
    ''' </summary>
    <Serializable()>
    Public Class AutocolorStyle
        Private Const NotSet As Integer = -1

        Public Property FontColor As Integer = NotSet
        Public Property Background As Integer = NotSet

        Public Sub New()
        End Sub

        Public Sub New(Optional fontColor As Color = Nothing, Optional background As Color = Nothing)
            If Not fontColor.IsEmpty Then Me.FontColor = ColorTranslator.ToOle(fontColor)
            If Not background.IsEmpty Then Me.Background = ColorTranslator.ToOle(background)
        End Sub

        Friend Sub ApplyTo(cell As AutocolorCell)
            If FontColor = NotSet Then
                cell.Font.ColorIndex = Fn.XlColorIndex.xlColorIndexAutomatic
            Else
                cell.Font.Color = FontColor
            End If
            If Background = NotSet Then
                cell.Interior.ColorIndex = Fn.XlColorIndex.xlColorIndexNone
            Else
                cell.Interior.Color = Background
            End If
        End Sub

        Friend Function IsAppliedTo(cell As AutocolorCell) As Boolean
            Dim fontMatches = If(FontColor = NotSet,
                                 CInt(cell.Font.ColorIndex) = Fn.XlColorIndex.xlColorIndexAutomatic,
                                 CInt(cell.Font.Color) = FontColor)
            Dim fillMatches = If(Background = NotSet,
                                 CInt(cell.Interior.ColorIndex) = Fn.XlColorIndex.xlColorIndexNone,
                                 CInt(cell.Interior.Color) = Background)
            Return fontMatches AndAlso fillMatches
        End Function
    End Class
End Namespace
