' Size units numbered 0 to 2, whose Description attributes give the readable names Point,
' Millimeter and Pixel.
Imports System.ComponentModel

Namespace PowerPoint.Studio.InsertGuides
Public Enum SizeUnits
    <Description("Point")> pt
    <Description("Millimeter")> mm
    <Description("Pixel")> px
End Enum


End Namespace
