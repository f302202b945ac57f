' Turns a PowerPoint slide into the string shown as its number.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerpointToolbox.TOCV3
Public Interface ISlideNumerator
    Function GetSlideNumberAsString(slide As Slide) As String
End Interface
End Namespace
