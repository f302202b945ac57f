' Finds the body placeholder on a slide master, or reads the master's theme. Both public functions
' use the master they are given, or else the slide master of PowerPoint's active presentation.
' When there is no application, no active presentation or no master, both return Nothing instead
' of failing.
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.ShapeManipulation.Formatting
    Public Class MasterFormat

        ''' <summary>
        ''' Returns the first shape on the master that is a body placeholder, or Nothing when the
        ''' master has no such shape or cannot be found.
        ''' </summary>
        Public Shared Function GetMasterMainPlaceHolderOrNothing(ByVal Optional master As Microsoft.Office.Interop.PowerPoint.Master = Nothing) As Microsoft.Office.Interop.PowerPoint.Shape

            Dim masterShapes = GetMasterShapes(master)
            Return masterShapes.FirstOrDefault(AddressOf IsBodyPlaceHolder)

        End Function

        Public Shared Function GetTheme(ByVal Optional master As Microsoft.Office.Interop.PowerPoint.Master = Nothing) As Microsoft.Office.Core.OfficeTheme
            ' The null-conditional access below turns a missing master into a Nothing theme.
            Dim slideMaster As Microsoft.Office.Interop.PowerPoint.Master = If(master, GetActivePresentationMaster())
            Return slideMaster?.Theme
        End Function

        Private Shared Function IsBodyPlaceHolder(ByVal shape As Microsoft.Office.Interop.PowerPoint.Shape) As Boolean
            ' AndAlso short-circuits, so PlaceholderFormat is read only on shapes that really are
            ' placeholders.
            Return shape.Type = Microsoft.Office.Core.MsoShapeType.msoPlaceholder AndAlso shape.PlaceholderFormat.Type = Microsoft.Office.Interop.PowerPoint.PpPlaceholderType.ppPlaceholderBody
        End Function

        Private Shared Function GetMasterShapes(ByVal Optional master As Microsoft.Office.Interop.PowerPoint.Master = Nothing) As List(Of Microsoft.Office.Interop.PowerPoint.Shape)
            Dim slideMaster As Microsoft.Office.Interop.PowerPoint.Master = If(master, GetActivePresentationMaster())
            Dim shapes As Microsoft.Office.Interop.PowerPoint.Shapes = slideMaster?.Shapes
            ' An empty list stands in for missing shapes, so callers can search it without
            ' checking for Nothing.
            Return If(shapes Is Nothing, New List(Of Microsoft.Office.Interop.PowerPoint.Shape), shapes.ToList())

        End Function

        Private Shared Function GetActivePresentationMaster() As Microsoft.Office.Interop.PowerPoint.Master
            ' Each ?. step yields Nothing if PowerPoint, its active presentation or that
            ' presentation's master is missing.
            Return Engine.PowerPoint.Application?.ActivePresentation?.SlideMaster
        End Function

    End Class

End Namespace
