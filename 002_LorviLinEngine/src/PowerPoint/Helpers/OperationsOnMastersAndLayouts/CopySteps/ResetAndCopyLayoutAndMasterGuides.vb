' Pipeline step that makes a destination layout and its slide master carry the same guides as a
' source layout and its master. The constructor resolves both masters from each layout's design,
' and Execute wraps the four objects and hands their guide collections to GuidesFacade.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.Studio.InsertGuides

Namespace PowerPoint.Helpers.OperationsOnMastersAndLayouts.CopySteps
Public Class ResetAndCopyLayoutAndMasterGuides
    Implements IStep

    Private ReadOnly _sourceLayout As CustomLayout
    Private ReadOnly _sourceMaster As Master
    Private ReadOnly _destinationLayout As CustomLayout
    Private ReadOnly _destinationMaster As Master


    Public Sub New(ByVal sourceLayout As CustomLayout, ByVal destinationLayout As CustomLayout)
        _sourceLayout = sourceLayout
        _destinationLayout = destinationLayout
        _sourceMaster = _sourceLayout.Design.SlideMaster
        _destinationMaster = _destinationLayout.Design.SlideMaster
    End Sub


    Public Sub Execute() Implements IStep.Execute
        Dim layoutSource = New LayoutLikeObject(_sourceLayout)
        Dim layoutDestination = New LayoutLikeObject(_destinationLayout)

        Dim masterSource = New MasterLikeObject(_sourceMaster)
        Dim masterDestination = New MasterLikeObject(_destinationMaster)

        ' Destination guides are removed before copying, so the result holds only the source's
        ' guides rather than adding them to whatever the destination already had.
        GuidesFacade.TryRemoveGuides(layoutDestination.Guides)
        GuidesFacade.TryRemoveGuides(masterDestination.Guides)

        GuidesFacade.TryCopyGuides(layoutSource.Guides, layoutDestination.Guides)
        GuidesFacade.TryCopyGuides(masterSource.Guides, masterDestination.Guides)
    End Sub
End Class
End Namespace
