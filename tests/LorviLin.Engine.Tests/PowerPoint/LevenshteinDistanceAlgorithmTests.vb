Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools
Imports Xunit

Namespace PowerPoint
    Public Class LevenshteinDistanceAlgorithmTests
        <Fact>
        Public Sub ClosestMatchKeepsTheNearestLayoutName()
            Assert.Equal(3, LevenshteinDistanceAlgorithm.LevenshteinDistance("kitten", "sitting"))
            Assert.Equal("Title and Content", LevenshteinDistanceAlgorithm.ClosestMatch("Title & Content", {"Section Header", "Title and Content", "Title Only"}))
        End Sub

        <Fact>
        Public Sub AnEmptySideCountsTheOtherLength()
            Assert.Equal(4, LevenshteinDistanceAlgorithm.LevenshteinDistance(Nothing, "abcd"))
            Assert.Equal(0, LevenshteinDistanceAlgorithm.LevenshteinDistance("", ""))
        End Sub
    End Class
End Namespace
