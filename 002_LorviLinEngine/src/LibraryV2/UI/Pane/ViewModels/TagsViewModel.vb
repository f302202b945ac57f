' Tags hold a set of TagViewModel values that callers edit by plain tag name. String arguments
' become TagViewModel through its widening conversion. Two TagViewModel values match when their
' names are equal in an ordinal comparison. Add and Remove record a stats action before changing
' the set. Two TagsViewModel instances are equal when their tag sets hold the same members.
Imports System.Linq
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.ParameterValidator
Imports LorviLin.Common.Wpf

Namespace LibraryV2.UI.Pane.ViewModels
    Friend Class TagsViewModel
        Implements ITagsViewModel
        ''' <summary>
        ''' With ParamArray, calling New() with no arguments gives an empty array, so only an
        ''' explicit Nothing throws.
        ''' </summary>
        Public Sub New(ParamArray tags As TagViewModel())
            If tags Is Nothing Then
                Throw New ArgumentNullException("tags")
            End If
            Me.Tags = tags.ToObservableSet()
        End Sub

        Public Property Tags As ObservableSet(Of TagViewModel) Implements ITagsViewModel.Tags

        ''' <summary>
        ''' The action is tracked on every call, whether or not the tag was already present.
        ''' </summary>
        Public Sub Add(tagName As String) Implements ITagsViewModel.Add
            Stats.Tracking.StatsTracker.TrackSingleAction(Stats.Tracking.LorviLinActions.LibTagCreated)
            Tags.Add(tagName)
        End Sub

        Public Sub Remove(tagName As String) Implements ITagsViewModel.Remove
            ' The action is tracked even when the tag is not in the set.
            Stats.Tracking.StatsTracker.TrackSingleAction(Stats.Tracking.LorviLinActions.LibTagDeleted)
            Tags.Remove(tagName)
        End Sub

        Public Function Contains(tagName As String) As Boolean Implements ITagsViewModel.Contains
            Return Tags.Contains(tagName)
        End Function

        Public Overrides Function ToString() As String
            If Tags Is Nothing Then
                Return Nothing
            End If

            ' Each element contributes its Name through ToString, e.g. tags "red" and "blue" give
            ' "red;blue".
            Return String.Join(";", Tags)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If ReferenceEquals(Nothing, obj) Then
                Return False
            End If
            If ReferenceEquals(Me, obj) Then
                Return True
            End If
            ' The exact type check means an instance of a derived type never equals this one.
            If obj.GetType() IsNot Me.GetType() Then
                Return False
            End If
            Dim other As TagsViewModel = CType(obj, TagsViewModel)

            ' The comparison looks at membership only, so two instances holding the same tags are
            ' equal regardless of order.
            Return Tags.SetEquals(other.Tags)
        End Function

        Public Overrides Function GetHashCode() As Integer
            If Tags Is Nothing Then
                Return 0
            End If

            Return Tags.GetHashCode()
        End Function
    End Class

    Public Class TagViewModel
        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String

        Public Overrides Function ToString() As String
            Return Name
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If ReferenceEquals(Nothing, obj) Then
                Return False
            End If

            If ReferenceEquals(Me, obj) Then
                Return True
            End If

            If obj.GetType() IsNot Me.GetType() Then
                Return False
            End If

            Dim other As TagViewModel = CType(obj, TagViewModel)

            ' String.Equals here is ordinal and case-sensitive, so "Red" and "red" are different
            ' tags; two Nothing names are equal.
            Return String.Equals(Name, other.Name)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' A Nothing name hashes to 0, which is consistent with Equals treating two Nothing
            ' names as equal.
            If Name Is Nothing Then
                Return 0
            End If

            Return Name.GetHashCode()
        End Function

        ''' <summary>
        ''' Because the conversion is widening, a plain string can be passed wherever a TagViewModel
        ''' is expected, as in Add, Remove and Contains.
        ''' </summary>
        Public Shared Widening Operator CType(name As String) As TagViewModel
            Return New TagViewModel(name)
        End Operator
    End Class
End Namespace
