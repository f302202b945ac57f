' Wraps a PowerPoint presentation to expose its TOC layouts, a temporary copy of it and its first
' master's width/height ratio.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition
    Public Class PresentationWrapper

        Public Sub New(presentation As Presentation)
            _presentation = presentation
        End Sub

        Private ReadOnly _presentation As Presentation


        Public Function GetTocLayouts() As CustomLayouts
            Return _presentation.GetTocLayouts()
        End Function

        Public Function GetTemporaryCopy() As TemporaryDocument.TemporaryPresentation
            ' Activates the presentation before copying it into a temporary presentation in the
            ' default save format.
            _presentation.TryActivate(0)
            Return TemporaryDocument.TemporaryPresentation.FromCopyOf(_presentation, PpSaveAsFileType.ppSaveAsDefault)
        End Function

        Public Function GetMasterWidthHeightRatio() As Double

            ' Only the first master is used; for example, 960 by 540 gives 1.777….
            Dim presentationMaster = _presentation.MastersList(False).First()
            Return presentationMaster.Width / presentationMaster.Height
        End Function

    End Class
End Namespace
