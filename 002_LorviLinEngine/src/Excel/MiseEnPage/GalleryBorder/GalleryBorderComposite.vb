' Combines several gallery borders into one, so a caller can draw them all through the single
' IGalleryBorder interface. DrawBorder passes the Graphics to each child in enumeration order.
' Equality and hashing are both derived from the children.
Namespace Excel.MiseEnPage.GalleryBorder
    Public Class GalleryBorderComposite
        Implements IGalleryBorder

        Private ReadOnly _borders As IEnumerable(Of IGalleryBorder)

        Public Sub New(borders As IEnumerable(Of IGalleryBorder))
            _borders = borders
        End Sub

        Public Sub DrawBorder(gfx As Graphics) Implements IGalleryBorder.DrawBorder
            For Each border As IGalleryBorder In _borders
                border.DrawBorder(gfx)
            Next
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            ElseIf obj Is Me Then
                Return True
            Else
                Dim other As GalleryBorderComposite = TryCast(obj, GalleryBorderComposite)
                If other Is Nothing Then
                    Return False
                Else
                    ' Order matters here: the same borders in another order are not equal.
                    Return _borders.SequenceEqual(other._borders)
                End If
            End If
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' XOR ignores order, so sequences that are equal still hash alike. An empty sequence
            ' hashes to 0.
            Return _borders.Aggregate(0, Function(current As Integer, border As IGalleryBorder) current Xor border.GetHashCode())
        End Function
    End Class
End Namespace
