' Defines how a gallery border item paints itself onto given graphics.
Namespace Excel.MiseEnPage.GalleryBorder
    Public Interface IGalleryBorder
        Sub DrawBorder(Gfx As System.Drawing.Graphics)
    End Interface

End Namespace
