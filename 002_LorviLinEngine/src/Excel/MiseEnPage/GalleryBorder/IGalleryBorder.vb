' Declares a border that draws itself onto a GDI+ Graphics surface.
Imports System.Drawing

Namespace Excel.MiseEnPage.GalleryBorder
Public Interface IGalleryBorder

    Sub DrawBorder(gfx As Graphics)

End Interface
End Namespace
