Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.CrossReferencing.Update
    ''' <summary>
    ''' Brings the cross-references of the active presentation up to date with its table of
    ''' contents, after the agenda is refreshed and before a presentation is finalized.
    ''' </summary>
    Public Module UpdaterInterface
        Public Sub UpdateCrossReferences(tocProvider As ITocProvider)
            Dim presentation = Engine.PowerPoint.Application.ActivePresentation
            Dim updater As New Updater(New PresentationCrossReferences(presentation), New TocSlidesInventory(presentation, tocProvider.Toc))
            updater.Update()
        End Sub
    End Module
End Namespace
