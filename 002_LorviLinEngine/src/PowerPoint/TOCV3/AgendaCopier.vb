' Copies agenda settings from a source presentation into a destination presentation. PasteTo opens
' the source through the presentation helper's read-only wrapper and passes the open presentation
' to CopyFromOpenPresentation. That method copies the content options, keeping the destination's
' own slide layouts when it has some. It then attaches the source's algorithm, looked up by its
' UID, to the destination, copies the agenda shapes across and copies the footer settings. The
' destination is held in a field so that LogWithContext can name it in each log line.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Powerpoint
Imports LorviLin.Engine.Tools.UI.WPF.Toasters

Namespace PowerPoint.TOCV3
    Friend Class AgendaCopier
        Private ReadOnly _sourcePresentationPath As String
        Private ReadOnly _sourcePresentationName As String

        Private ReadOnly _presentationHelper As IPresentationHelper
        ''' <summary>
        ''' Assigned at the start of CopyFromOpenPresentation; LogWithContext reads its Name, so it
        ''' must be set before the first log call.
        ''' </summary>
        Private _destinationPresentation As Microsoft.Office.Interop.PowerPoint.Presentation

        Private ReadOnly _toasterDisplayer As IToasterDisplayer

        Public Sub New(sourcePresentationPath As String,
                       sourcePresentationName As String,
                       presentationHelper As IPresentationHelper,
                       toasterDisplayer As IToasterDisplayer)

            _sourcePresentationPath = sourcePresentationPath
            _sourcePresentationName = sourcePresentationName
            _presentationHelper = presentationHelper
            _toasterDisplayer = toasterDisplayer
        End Sub

        Friend Sub PasteTo(destinationPresentationAsTocItem As IPresentationAsTocItem)
            _presentationHelper.WithOpenedReadOnlyPresentation(_sourcePresentationPath, Sub(presentation) CopyFromOpenPresentation(presentation, destinationPresentationAsTocItem))
        End Sub

        Private Sub CopyFromOpenPresentation(templatePresentation As Microsoft.Office.Interop.PowerPoint.Presentation,
                                             destinationPresentationAsTocItem As IPresentationAsTocItem)

            _destinationPresentation = destinationPresentationAsTocItem.Pres

            LogWithContext("start")

            ' With no destination options the null-conditional access yields Nothing, and the
            ' source's layouts are then saved unchanged.
            Dim tocLayout As PowerpointToolbox.TOCV3.Options.UsedLayouts = destinationPresentationAsTocItem.tocOptions?.UsedSlideLayouts
            LogWithContext("copy options")
            Dim optionsFromPres = TocContentOptions.GetFromPres(templatePresentation)
            If tocLayout IsNot Nothing Then
                optionsFromPres.UsedSlideLayouts = tocLayout
            End If

            optionsFromPres.SaveOnPres(_destinationPresentation)

            LogWithContext("change algo")
            Dim uid As String = TOCalgorithm.GetAlgoUID(templatePresentation)

            Dim presentationAsTocItem = destinationPresentationAsTocItem
            ' The algorithm is chosen by the source's UID but built for the destination item, then
            ' attached to the destination presentation.
            Dim algorithm = TOCAlgorithms.CreateAlgorithmFrom(uid, presentationAsTocItem)
            algorithm.AttachAlgoToPres(_destinationPresentation)

            LogWithContext("copy agenda shapes across presentations")
            TocShapes.CopyAcrossPresentations(templatePresentation, _destinationPresentation)

            ' The wrapper is built over the destination, so CopyFromPres pulls the source's footer
            ' settings into it.
            Dim footerWrapper = TocController.BuildFooterWrapperFromPresentation(_destinationPresentation, _toasterDisplayer)
            footerWrapper.CopyFromPres(templatePresentation)
        End Sub

        Private Sub LogWithContext(message As String)
            Dim loggingContext = _destinationPresentation.Name
            Dim prefix = $"Apply master from {_sourcePresentationName} to presentation {loggingContext}"
            Dim logMessage = $"{prefix}: {message}"
            Log.Info(logMessage)
        End Sub

    End Class

End Namespace
