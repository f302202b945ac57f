Namespace Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization.ShapeFixer
    ''' <summary>
    ''' Entry point for repairing the clipboard data of a PowerPoint shape before it is stored.
    ''' Plain form: the data is handed back as it is. The repair from a serialized slide
    ''' (SerializedSlideNavigator) is not joined, as nothing in the engine yields a serialized slide.
    ''' </summary>
    Public NotInheritable Class PowerPointClipboardShapeFixer

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns the data to store for the shape; wrappers that are not PowerPoint wrappers pass
        ''' Nothing as the shape, and their data is kept as it is.
        ''' </summary>
        Public Shared Function TryFixPowerPointShape(serializedData As Byte(), shape As MsPowerPoint.Shape) As Byte()
            Return serializedData
        End Function
    End Class
End Namespace
