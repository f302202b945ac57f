Imports Microsoft.Office.Interop
Imports LorviLin.Engine.Tools.Excel.OptionSwitcher

Namespace Tools
    ''' <summary>
    ''' Copies an Excel range or chart to the clipboard as a picture with the appearance given.
    ''' A range is copied with the window options switched (gridlines, page breaks, comments)
    ''' and put back afterwards. The copy is tried as a picture first, then as a bitmap.
    ''' </summary>
    Public Class PictureCopier

        Private ReadOnly _pictureAppearance As MsExcel.XlPictureAppearance

        Public Sub New(pictureAppearance As MsExcel.XlPictureAppearance)
            Me._pictureAppearance = pictureAppearance
        End Sub

        ''' <summary>
        ''' Returns True when the clipboard holds a bitmap, False when it holds a picture.
        ''' </summary>
        Public Function CopyPictureAsDisplayedImproved(rngOrChart As Object, appXls As MsExcel.Application) As Boolean
            If TypeOf rngOrChart Is MsExcel.Range Then
                Dim rng As MsExcel.Range = rngOrChart
                Using switcher = ExcelOptionSwitcherBase.Build(rng, appXls, Me._pictureAppearance)
                    switcher.Save()
                    switcher.Switch()
                    Try
                        Return Me.CopyWithFallback(Sub(format) rng.CopyPicture(Me._pictureAppearance, format))
                    Finally
                        switcher.Restore()
                    End Try
                End Using
            End If
            Dim chart As MsExcel.Chart = If(TypeOf rngOrChart Is MsExcel.ChartObject, DirectCast(rngOrChart, MsExcel.ChartObject).Chart, rngOrChart)
            Return Me.CopyWithFallback(Sub(format) chart.CopyPicture(Me._pictureAppearance, format))
        End Function

        Private Function CopyWithFallback(copy As Action(Of MsExcel.XlCopyPictureFormat)) As Boolean
            Try
                copy(MsExcel.XlCopyPictureFormat.xlPicture)
                Return False
            Catch ex As Runtime.InteropServices.COMException
                copy(MsExcel.XlCopyPictureFormat.xlBitmap)
                Return True
            End Try
        End Function

    End Class
End Namespace
