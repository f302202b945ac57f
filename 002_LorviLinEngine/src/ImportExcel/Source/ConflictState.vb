' Holds the outcome of resolving a clash between import sources: an update result, the preferred
' source, and the duplicate sources to unrecord. The constructor enforces one rule: duplicates can
' be listed only when there is no conflict.
Imports System.Collections.Generic

Namespace ImportExcel.Source
    Public Structure ConflictState
        Public UpdateResult As UpdateResult
        Public ReadOnly PreferredSource As IImportSource
        Public ReadOnly DuplicatesToUnrecord As List(Of IImportSource)

        Public ReadOnly Property HasDuplicatesToUnrecord As Boolean
            Get
                Return DuplicatesToUnrecord IsNot Nothing AndAlso DuplicatesToUnrecord.Count > 0
            End Get
        End Property

        Public ReadOnly Property HasConflict As Boolean
            Get
                ' There is a conflict when the result is anything other than Ok or when no
                ' preferred source was chosen.
                Return UpdateResult <> UpdateResult.Ok OrElse PreferredSource Is Nothing
            End Get
        End Property

        Public Sub New(updateResult As UpdateResult, preferredSource As IImportSource,
                       duplicatesToUnrecord As List(Of IImportSource))
            Me.UpdateResult = updateResult
            Me.PreferredSource = preferredSource
            Me.DuplicatesToUnrecord = duplicatesToUnrecord

            ' For example, an Ok result with a preferred source and two duplicates is accepted,
            ' but the same duplicates with a Nothing source throw.
            If HasDuplicatesToUnrecord AndAlso HasConflict Then Throw New ArgumentException
        End Sub
    End Structure
End Namespace
