' Wraps a layout view model as a choice. Two choices are equal when their runtime types match and
' their layouts are equal.
Imports LorviLin.Engine.Tools.UI.WPF.Layout

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel.Choices
    Public Class TocLayoutChoice
        Inherits TocOptionChoiceWithStaticDisplayName(Of LayoutViewModel)
        Implements IEquatable(Of TocLayoutChoice)

        Public Sub New(value As LayoutViewModel)
            ' The display name is stored as Nothing, so DisplayName always returns Nothing for
            ' this choice.
            MyBase.New(Nothing, value)
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            Return Me.Equals(TryCast(obj, TocLayoutChoice))
        End Function

        Public Overloads Function Equals(other As TocLayoutChoice) As Boolean Implements IEquatable(Of TocLayoutChoice).Equals
            If other Is Nothing Then
                Return False
            End If

            If Object.ReferenceEquals(Me, other) Then
                Return True
            End If

            ' The exact type comparison stops a subclass instance from equalling a base instance.
            ' The final check relies on the layout view model's own Equals.
            If (Me.GetType() <> other.GetType()) Then
                Return False
            End If

            Return other.Value.Equals(Me.Value)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Value.GetHashCode()
        End Function
    End Class
End Namespace
