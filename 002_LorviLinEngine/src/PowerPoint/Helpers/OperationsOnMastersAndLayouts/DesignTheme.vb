' Swaps one presentation design for a copy of another design while keeping the replaced design's
' master shapes and custom layouts. CreateFromTocLayout takes the design that owns the layout
' named by a TOC layout and uses it as the source. ReplaceButKeepLayoutsAndShapes clones that
' source design and clears the clone's master shapes. It then copies in the old master's shapes
' and layouts and deletes the clone's own layouts. Finally it deletes the old design and gives the
' clone its name.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Options.UsedLayouts
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.PowerPoint
Imports LorviLin.Engine.Tools.WindowsAPI
Imports Ppt = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Helpers.OperationsOnMastersAndLayouts

    Public Class DesignTheme

#Region "Variables"

        Private ReadOnly _sourceDesign As Ppt.Design

#End Region

#Region "Constructor"

        Private Sub New(sourceDesign As Ppt.Design)
            _sourceDesign = sourceDesign
        End Sub

#End Region

#Region "Public interface"

        Public Shared Function CreateFromTocLayout(tocLayout As TocLayout, presentation As Ppt.Presentation) As DesignTheme
            ' The source is the design of whichever layout matches the TOC layout's name.
            Dim designTemplate = presentation.GetLayoutByName(tocLayout.LayoutName, Nothing).Design
            Return New DesignTheme(designTemplate)
        End Function

        Public Sub ReplaceButKeepLayoutsAndShapes(designToBeReplaced As Ppt.Design)
            Dim clonedDesign As Ppt.Design = _sourceDesign.Clone()

            Dim clonedMaster As Ppt.Master = clonedDesign.SlideMaster
            ' The count must be taken before any layout is pasted. The pasted layouts are added
            ' after the originals, so the originals stay at indices 1 to n. For example, with 3
            ' original layouts and 5 copied ones, the master holds 8 layouts, and deleting indices
            ' 3, 2 and 1 leaves only the 5 copies.
            Dim nbOriginalLayoutsOnClonedMaster As Integer = clonedDesign.SlideMaster.CustomLayouts.Count

            Dim masterToBeReplaced As Ppt.Master = designToBeReplaced.SlideMaster

            ' The clone's own master shapes are removed first, so the master ends up holding only
            ' the replaced master's shapes.
            DeleteShapes(clonedMaster:=clonedMaster)
            CopyShapes(masterToBeReplaced:=masterToBeReplaced, clonedMaster:=clonedMaster)

            CopyLayouts(masterToBeReplaced:=masterToBeReplaced, clonedMaster:=clonedMaster)
            DeleteFirstLayouts(clonedMaster:=clonedMaster, numberToDelete:=nbOriginalLayoutsOnClonedMaster)

            DeleteDesignToBeReplacedAndRenameClonedDesign(designToBeReplaced:=designToBeReplaced, clonedDesign:=clonedDesign)
        End Sub

#End Region

#Region "Private methods"

        Private Shared Sub DeleteShapes(clonedMaster As Ppt.Master)
            clonedMaster.ShapesList.ForEach(Sub(s) s.Delete())
        End Sub

        Private Shared Sub CopyShapes(masterToBeReplaced As Ppt.Master, clonedMaster As Ppt.Master)
            masterToBeReplaced.Shapes.ToList.ForEach(Sub(s) s.CopyPasteFunctionToShapes(clonedMaster.Shapes))
        End Sub

        Private Shared Sub CopyLayouts(masterToBeReplaced As Ppt.Master, clonedMaster As Ppt.Master)
            'Copy and paste layouts
            For Each existingLayout As Ppt.CustomLayout In masterToBeReplaced.CustomLayouts
                ' The layouts are copied and pasted one at a time, in the source master's order.
                ClipboardAPI.ClipboardWrapper.CopyPasteAction(Sub()
                                                                  existingLayout.Copy()
                                                                  clonedMaster.CustomLayouts.Paste()
                                                              End Sub)
            Next
        End Sub

        Private Shared Sub DeleteFirstLayouts(clonedMaster As Ppt.Master, numberToDelete As Integer)
            ' Deleting from the highest index down keeps the indices still to be deleted in place.
            ' Going upward would shift layouts and remove copied ones.
            For layoutIndex As Integer = numberToDelete To 1 Step -1
                clonedMaster.CustomLayouts(layoutIndex).Delete()
            Next
        End Sub

        Private Shared Sub DeleteDesignToBeReplacedAndRenameClonedDesign(designToBeReplaced As Ppt.Design, clonedDesign As Ppt.Design)
            ' The name is read before Delete, and the clone takes it only once the old design has
            ' been removed.
            Dim nameOfReplacedDesign As String = designToBeReplaced.Name
            designToBeReplaced.Delete()
            clonedDesign.Name = nameOfReplacedDesign
        End Sub

#End Region

    End Class

End Namespace
