' Both members take an interop presentation and return an IPresentationAsTocItem, as separate get
' and create entry points.
Namespace PowerPoint.TOCV3
Public Interface IPresentationAsTocItemProvider
    Function GetPresentationAsTocItem(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As PowerpointToolbox.TOCV3.IPresentationAsTocItem
    Function CreatePresentationAsTocItem(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As PowerpointToolbox.TOCV3.IPresentationAsTocItem
End Interface
End Namespace
