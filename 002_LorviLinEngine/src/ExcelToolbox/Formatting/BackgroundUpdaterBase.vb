' Cycles a chart element's background through an ordered list of interior formats. Each call finds
' the first format already applied and applies the next one. After the last format, it removes the
' background. Subclasses decide which object the selection yields and how its background is
' cleared.
Namespace ExcelToolbox.Formatting
    Friend MustInherit Class BackgroundUpdaterBase(Of T)
        Implements IBackgroundUpdater

        Private ReadOnly _element As T

        Public Sub New(selection As Object)
            ' The overridden GetPartToFormat runs before any subclass constructor body, so
            ' overrides must not rely on subclass fields.
            _element = GetPartToFormat(selection)
        End Sub

        Public Sub ApplyNextCycleBackgroundColor(interiorColorFormats As List(Of RngInterior)) Implements IBackgroundUpdater.ApplyNextCycleBackgroundColor
            For i = 0 To interiorColorFormats.Count - 1
                Dim interiorColorFormat = interiorColorFormats(i)
                If Not interiorColorFormat.IsAlreadyAppliedTo(_element) Then Continue For
                Dim nextFormatIndex = i + 1
                If nextFormatIndex < interiorColorFormats.Count Then
                    Dim nextInteriorColorFormat = interiorColorFormats(nextFormatIndex)
                    nextInteriorColorFormat.Apply(_element)
                Else
                    RemoveBackground(_element)
                End If
                Return
            Next
            ' Reached when no format in the list matches, such as a custom colour, so the cycle
            ' restarts at the first entry. The list must not be empty, because First throws on an
            ' empty list.
            interiorColorFormats.First.Apply(_element)
        End Sub

        Public Sub RemoveBackground() Implements IBackgroundUpdater.RemoveBackground
            RemoveBackground(_element)
        End Sub

        Protected MustOverride Function GetPartToFormat(selection As Object) As T
        Protected MustOverride Sub RemoveBackground(element As T)
    End Class
End Namespace
