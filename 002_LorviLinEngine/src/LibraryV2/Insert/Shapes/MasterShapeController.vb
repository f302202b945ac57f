' Keeps a library item's shape on the slide masters of the active presentation, finding it by a
' tag whose value is the stored item's Id. Presence is checked only on the master of the first
' active slide's design, while removal and insertion go through every design in the presentation.
' Insertion pastes whatever the clipboard holds, so the item must already be on the clipboard when
' AddToMask is called; masters that already carry the tagged shape are skipped.
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.WindowsAPI
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace LibraryV2.Insert.Shapes
    Friend Class MasterShapeController(Of T As IStoredItem)
        Public Function IsInMask(cachedItem As ICache(Of T)) As Boolean
            ' Index 1 is the first of the active slides, and its design alone decides the answer
            ' even when other designs' masters differ.
            Dim slide As Slide = ToolsPpt.GetActiveSlidesOrNothing(Engine.PowerPoint.Application)(1)
            Return IsInMask(cachedItem, slide.Design.SlideMaster)
        End Function

        Private Shared Function IsInMask(cachedItem As ICache(Of T), master As Master) As Boolean
            Dim shape As Shape = ToolsPpt.GetShapeFromTag(master.Shapes.ToList(), "LORVILINSHAPELIBITEMID", cachedItem.StoredItem.Id)
            Return shape IsNot Nothing
        End Function

        Public Sub RemoveFromMask(cachedItem As ICache(Of T))
            Dim presentation As Presentation = Engine.PowerPoint.Application.ActivePresentation

            For Each design In presentation.DesignsList()
                Dim master As Master = design.SlideMaster
                Dim shape As Shape = ToolsPpt.GetShapeFromTag(master.Shapes.ToList(), "LORVILINSHAPELIBITEMID", cachedItem.StoredItem.Id)
                ' Removes the tagged shape that GetShapeFromTag returns for each master, so a
                ' design without the item is simply passed over.
                If shape IsNot Nothing Then shape.Delete()
            Next
        End Sub

        Public Function AddToMask(cachedItem As ICache(Of T)) As List(Of Shape)
            Dim presentation As Presentation = Engine.PowerPoint.Application.ActivePresentation
            Return InsertOnMaster(cachedItem, presentation)
        End Function

        Private Shared Function InsertOnMaster(cachedItem As ICache(Of T), destinationPresentation As Presentation) As List(Of Shape)
            Dim shapesPasted As List(Of Shape) = New List(Of Shape)()

            For Each design In destinationPresentation.DesignsList()
                Dim master As Master = design.SlideMaster
                Dim shapes As Microsoft.Office.Interop.PowerPoint.Shapes = master.Shapes
                Dim shape As Shape = ToolsPpt.GetShapeFromTag(shapes.ToList(), "LORVILINSHAPELIBITEMID", cachedItem.StoredItem.Id)

                If shape Is Nothing Then
                    ' The paste is retried through the clipboard wrapper and only the first shape
                    ' of the pasted range is kept, giving one entry per master that lacked the
                    ' item.
                    Dim shapeCopy As Shape = ClipboardWrapper.ObsoleteRetryFunction(Of ShapeRange)(AddressOf shapes.Paste, True)(1)
                    shapesPasted.Add(shapeCopy)
                End If
            Next

            Return shapesPasted
        End Function
    End Class
End Namespace
