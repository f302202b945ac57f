Namespace OfficeAddin
    ''' <summary>
    ''' Turns the add-in's icons and drawn pictures into the OLE pictures Office shows on the ribbon
    ''' (button images, gallery items), through the conversion AxHost keeps for its subclasses.
    ''' </summary>
    Public NotInheritable Class PictureConverter
        Inherits AxHost

        Private Sub New()
            MyBase.New(String.Empty)
        End Sub

        Public Shared Function ImageToPictureDisp(image As Image) As stdole.IPictureDisp
            Return CType(GetIPictureDispFromPicture(image), stdole.IPictureDisp)
        End Function

        ''' <summary>Nothing for no icon, so a button without an image stays blank.</summary>
        Public Shared Function IconToPictureDisp(icon As Icon) As stdole.IPictureDisp
            If icon Is Nothing Then Return Nothing
            Return ImageToPictureDisp(icon.ToBitmap())
        End Function
    End Class
End Namespace
