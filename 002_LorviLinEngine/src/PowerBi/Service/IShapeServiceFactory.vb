' Makes a shape service for a given bitmap and tag string.
Namespace PowerBi.Service
    Friend Interface IShapeServiceFactory
        Function GetShapeService(bitmap As Drawing.Bitmap, tags As String) As IShapeService
    End Interface
End Namespace
