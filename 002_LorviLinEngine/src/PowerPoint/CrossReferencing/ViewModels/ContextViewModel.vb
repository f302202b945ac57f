' Wraps a PowerPoint text range as one view model per run, and rebuilds the plain text by joining
' the run texts in order.
Imports System
Imports System.Collections.Generic
Imports System.Linq

Namespace PowerPoint.CrossReferencing.ViewModels
Public Class ContextViewModel
    Public ReadOnly Property Text As String
        Get
            Return String.Join("", Runs.Select(Function(run) run.Text))
        End Get
    End Property

    Public ReadOnly Property Runs As List(Of RunViewModel) = New List(Of RunViewModel)()

    Public Sub New(textRange As Microsoft.Office.Interop.PowerPoint.TextRange)
        ' With no range, Runs stays empty and Text is an empty string instead of an error.
        If textRange Is Nothing Then Return

        For Each run As Microsoft.Office.Interop.PowerPoint.TextRange In textRange.Runs()
            Runs.Add(New RunViewModel(run))
        Next
    End Sub
End Class
End Namespace
