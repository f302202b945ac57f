Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Excel

Namespace ImportExcel.Source
    ''' <summary>
    ''' A range exported as a picture. When the hidden rows and columns at the first export were
    ''' kept (initialRangeState), the same ones are hidden for the picture.
    ''' </summary>
    Public Class RangeSource
        Inherits RangeSourceBase

        Private ReadOnly _initialRangeState As InitialRangeState

        Public Sub New(id As ExportID, sourceRange As Range, initialRangeState As InitialRangeState)
            MyBase.New(sourceRange, id)
            _initialRangeState = initialRangeState
        End Sub

        Public Overrides ReadOnly Property SourceType As ExportTypes = ExportTypes.Range

        Public Overrides ReadOnly Property InitialRangeState As InitialRangeState
            Get
                Return _initialRangeState
            End Get
        End Property

        Public ReadOnly Property SourceRange As Range
            Get
                Return Rng
            End Get
        End Property

        Public Overrides Sub CopyData(pictureAppearance As XlPictureAppearance)
            Log.Info("Copy range picture into clipboard")
            Dim visibilitySwitcher = If(_initialRangeState Is Nothing,
                                        RangeVisibilitySwitcher.EnsureVisibility(Rng, True),
                                        RangeVisibilitySwitcher.ForceRangeHiddenState(Rng, _initialRangeState))
            Try
                Rng.CopyPicture(pictureAppearance, XlCopyPictureFormat.xlPicture)
                CopiedAsBitmap = False
            Finally
                visibilitySwitcher.RestoreVisibility()
            End Try
        End Sub
    End Class
End Namespace
