' Decorator that rebuilds the presentation's TOC tree from its current slides before the wrapped
' update runs.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.UI.Options.ValueUpdateCommands
Public Class WithTocTreeBuildingBefore(Of T)
    Inherits UpdateValueCommandDecoratorBase(Of T)

    Private ReadOnly _tocController As TocController

    Public Sub New(wrappedCommand As IValueUpdateCommand(Of T), tocController As TocController)
        MyBase.New(wrappedCommand)

        _tocController = tocController
    End Sub

    ''' <summary>
    ''' Reads the TOC items from the slides and builds the tree on the controller's Toc, so the core
    ''' update that follows works on a tree matching the slides. If reading or building throws, the
    ''' update does not run.
    ''' </summary>
    Protected Overrides Sub BeforeWrappedCommandExecuted(newValue As T)
        Dim tocAlgo = _tocController.TocAlgo
        Dim pres = _tocController.Toc
        Dim lstTocItems As List(Of TocItem) = tocAlgo.CustomTocSlideDAL.GetTocItemsFromSlides(pres)
        pres.BuildTocTree(tocAlgo.CustomTocShapesDAL, lstTocItems)
    End Sub
End Class
End Namespace
