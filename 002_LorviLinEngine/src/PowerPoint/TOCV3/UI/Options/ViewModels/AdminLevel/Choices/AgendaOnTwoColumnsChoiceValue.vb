' Holds the two flags behind the two-column agenda setting and compares instances by those flags.
' A value read from options therefore matches the provider's preset with equal flags even when it
' is a different instance.
Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
    Public Class AgendaOnTwoColumnsChoiceValue
        Implements IEquatable(Of AgendaOnTwoColumnsChoiceValue)

        Public Property DisplayOnTwoColumns As Boolean
        Public Property ForceDisplayOnTwoColumns As Boolean

        Public Sub New(displayOnTwoColumns As Boolean, forceDisplayOnTwoColumns As Boolean)
            Me.DisplayOnTwoColumns = displayOnTwoColumns
            Me.ForceDisplayOnTwoColumns = forceDisplayOnTwoColumns
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            ' TryCast yields Nothing for any other type, and the typed overload treats Nothing as
            ' unequal.
            Return Me.Equals(TryCast(obj, AgendaOnTwoColumnsChoiceValue))
        End Function

        Public Overloads Function Equals(other As AgendaOnTwoColumnsChoiceValue) As Boolean Implements IEquatable(Of AgendaOnTwoColumnsChoiceValue).Equals
            If other Is Nothing Then
                Return False
            End If

            If Object.ReferenceEquals(Me, other) Then
                Return True
            End If

            Return Me.DisplayOnTwoColumns = other.DisplayOnTwoColumns AndAlso
                Me.ForceDisplayOnTwoColumns = other.ForceDisplayOnTwoColumns
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Hashes the same two flags that Equals compares, so equal values give equal hash
            ' codes.
            Return Tuple.Create(Me.DisplayOnTwoColumns, Me.ForceDisplayOnTwoColumns).GetHashCode()
        End Function
    End Class
End Namespace
