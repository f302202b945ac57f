' Decides whether two links count as equal by comparing their potential source information, so
' links with matching sources can be grouped or deduplicated together.
Imports LorviLin.Engine.ImportExcel.UpdateAll
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository

Namespace ExcelExport.ExcelLinkManager.IssuesPage.Container
    Public Class LinkWithAssociatedSlideSourceComparer
        Implements IEqualityComparer(Of LinkWithAssociatedSlide)

        Public Overloads Function Equals(x As LinkWithAssociatedSlide, y As LinkWithAssociatedSlide) As Boolean Implements IEqualityComparer(Of LinkWithAssociatedSlide).Equals
            ' Either argument being Nothing gives False, even when both are Nothing.
            If x Is Nothing OrElse y Is Nothing Then
                Return False
            ElseIf x Is y Then
                Return True
            Else
                Return SourceInfo.AreEqual(x.PotentialSourcesInfo, y.PotentialSourcesInfo)
            End If
        End Function

        Public Overloads Function GetHashCode(obj As LinkWithAssociatedSlide) As Integer Implements IEqualityComparer(Of LinkWithAssociatedSlide).GetHashCode
            ' With a constant hash, every item lands in the same bucket, so hashed collections
            ' fall back to Equals for every comparison.
            Return 0
        End Function
    End Class
End Namespace
