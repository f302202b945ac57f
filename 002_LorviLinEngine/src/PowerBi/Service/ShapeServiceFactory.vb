' Creates a ShapeService for a bitmap and tag string, giving each one its own new ShapeTagService.
Imports System.Drawing

Namespace PowerBi.Service
    Friend Class ShapeServiceFactory
        Implements IShapeServiceFactory
        Public Function GetShapeService(bitmap As Bitmap, tags As String) As IShapeService Implements IShapeServiceFactory.GetShapeService
            Return New ShapeService(bitmap, tags, New ShapeTagService)
        End Function

    End Class
End Namespace
