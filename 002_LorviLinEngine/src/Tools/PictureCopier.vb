Imports LorviLin.Common.Logging
Imports MsExcel = Microsoft.Office.Interop.Excel

Namespace Tools

    ''' <summary>
    ''' Copies a range, a chart or a chart object to the clipboard as a picture, with the screen
    ''' updated so that the copy shows what is displayed.
    ''' </summary>
    Friend Class PictureCopier

        Private ReadOnly _pictureAppearance As MsExcel.XlPictureAppearance

        Public Sub New(pictureAppearance As MsExcel.XlPictureAppearance)
            _pictureAppearance = pictureAppearance
        End Sub

        ''' <summary>
        ''' Copies as a vector picture, or as a bitmap when Excel refuses the vector copy.
        ''' Returns True when the clipboard holds a bitmap.
        ''' </summary>
        Public Function CopyPictureAsDisplayedImproved(rngOrChart As Object, application As MsExcel.Application) As Boolean
            Dim screenUpdating = application.ScreenUpdating
            Try
                application.ScreenUpdating = True
                Try
                    rngOrChart.CopyPicture(_pictureAppearance, MsExcel.XlCopyPictureFormat.xlPicture)
                    Return False
                Catch ex As Exception
                    Log.Warning("Copy as picture failed, copied as bitmap", ex)
                    rngOrChart.CopyPicture(_pictureAppearance, MsExcel.XlCopyPictureFormat.xlBitmap)
                    Return True
                End Try
            Finally
                application.ScreenUpdating = screenUpdating
            End Try
        End Function
    End Class
End Namespace
