' Invalidates all ribbon controls in one call.
Namespace OfficeAddin
    Public Interface ILorviLinRibbonControls
        Sub InvalidateAll()
    End Interface
End Namespace
