' Determines whether a given Word table lies in the selection by temporarily appending a marker
' string to its Descr property, then checking whether any table in the selection ends with that
' marker. Tag appends the marker, IsTagged tests for it as a suffix, and UnTag removes it again.
' The three calls must run in that order so the description is restored. Writes that raise
' NotImplementedException are ignored, so the marker may not be added.
Option Explicit On
Option Strict On

Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.Word

Namespace Tools.Extensions.Word
    Public Module WordTableExtension

        ''' <summary>
        ''' Null or empty is rejected because EndsWith with an empty string is True, which would
        ''' make every table with a description look tagged.
        ''' </summary>
        Public Class TagString

            Public ReadOnly Value As String

            Public Sub New(value As String)
                If String.IsNullOrEmpty(value) Then
                    Throw New ArgumentException("valueCannot be null or empty")
                End If
                Me.Value = value
            End Sub

        End Class

        <System.Runtime.CompilerServices.Extension()>
        Public Function IsSelected(table As Table, selection As Selection) As Boolean
            Try
                ' An unusual marker makes it unlikely that an existing description already ends
                ' with it.
                Dim uniqueTagString = New TagString("*$*$LORVILIN_TableIsSelected`_#[%£=+@")
                Tag(table, uniqueTagString)
                ' Any returns True as soon as one table in the selection carries the marker just
                ' set.
                Dim result = selection.Tables.Cast(Of Table).Any(Function(t) IsTagged(t, uniqueTagString))
                UnTag(table, uniqueTagString)
                Return result
            Catch ex As System.Runtime.InteropServices.COMException
                'The product can not find the table currently selected by the user. 
                Return False
            End Try
        End Function
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsTagged(table As Table, tagString As TagString) As Boolean
            ' Descr is checked for Nothing first so EndsWith is never called on a null string.
            Return table.Descr IsNot Nothing AndAlso table.Descr.EndsWith(tagString.Value)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Sub Tag(table As Table, tagString As TagString)
            Dim newDescription = table.Descr & tagString.Value

            TrySetDescription(table, newDescription)
        End Sub

        <System.Runtime.CompilerServices.Extension()>
        Public Sub UnTag(table As Table, tagString As TagString)
            If table.Descr Is Nothing Then
                Return
            End If

            If Not table.IsTagged(tagString) Then
                Return
            End If

            ' IsTagged has confirmed the suffix, so LastIndexOf finds the trailing copy. For
            ' example, with "Sales" plus the marker, startIndex is 5, and Remove gives back
            ' "Sales".
            Dim startIndex = table.Descr.LastIndexOf(tagString.Value)

            TrySetDescription(table, table.Descr.Remove(startIndex, tagString.Value.Length))
        End Sub

        ''' <summary>
        ''' Only NotImplementedException is swallowed. Any other exception reaches the caller.
        ''' </summary>
        Private Sub TrySetDescription(table As Table, newDescription As String)
            Try
                table.Descr = newDescription
            Catch ex As NotImplementedException
                'Referential links doesn't have implemented Desc property
            End Try
        End Sub
    End Module

End Namespace
