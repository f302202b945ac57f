' Looks up an icon by name, returning Nothing when there is none.
Namespace OfficeAddin.IconProviders
    Public Interface IIconProvider
        Function GetIconOrNothing(name As String) As System.Drawing.Icon
    End Interface
End Namespace
