Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelExport.LorviLinLink
    ''' <summary> Factory Class to instantiate new links from LorviLin or Office links </summary>
    Public Class LorviLinPowerPointShapeOrTableLinkFactory
        ''' <summary>
        ''' Create a new Link from a PowerPoint Shape
        ''' </summary>
        ''' <param name="shape">The shape to create the link</param>
        ''' <returns>If the shape has a stored LorviLinLink information, create a new Link with this
        ''' shape. Otherwise return Nothing</returns>
        Public Shared Function CreateFrom(ByVal shape As Shape) _
            As LorviLinLinkBaseShape
            ' Inaccessible or non-linked shapes give Nothing rather than an error, so callers must
            ' handle Nothing.
            If Not shape.IsAccessible() Then Return Nothing
            If Not LinkStoredInformation.IsLorviLinLink(shape) Then Return Nothing

            ' Tables get the table link so a refresh resizes and refills the table. Every other
            ' shape gets a plain shape link.
            Dim link = CreateNewLink(shape)
            ' The stored information is read from the same shape after the link type is chosen.
            link.StoredSourceInformation = New LinkStoredInformation(shape)

            Return link
        End Function

        ''' <summary> Create a new LorviLinLink from a shape, depending on the shape type </summary>
        ''' <param name="shape">The shaped used to create this link object.</param>
        Private Shared Function CreateNewLink(shape As Shape) As LorviLinLinkBaseShape
            If shape.IsTable() Then Return New LorviLinLinkPowerPointTable(shape)
            Return New LorviLinLinkPowerPointShape(shape)
        End Function
    End Class
End Namespace
