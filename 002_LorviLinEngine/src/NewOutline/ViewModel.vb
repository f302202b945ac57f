' Builds the PowerPoint outline tree: the active presentation comes first, followed by every other
' open presentation. Each read of Roots creates a fresh RootNodeViewModel and returns its
' children, so the list reflects the presentations open at that moment.
Imports Microsoft.Office
Imports LorviLin.Engine.PowerPoint.CrossReferencing.ViewModels.Outline
Imports LorviLin.Engine.PowerPoint.CrossReferencing.ViewModels.Outline.Nodes
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace NewOutline
Public Class NewOutlineViewModel
    Inherits OutlineViewModel

    Public Sub New(tocProvider As ITocProvider)
        MyBase.New(tocProvider)
    End Sub

    Public Overrides ReadOnly Property Roots As IEnumerable(Of NodeViewModel)
        Get
            Return New RootNodeViewModel(TocProvider, OutlineInfo).Children
        End Get
    End Property

End Class

Public Class RootNodeViewModel
    Inherits NodeViewModel

    Public Sub New(tocProvider As ITocProvider, outlineInfo As OutlineInfo)
        ' The root has an empty name and no parent, and only its Children are exposed as roots.
        MyBase.New(String.Empty, Nothing, outlineInfo, Nothing, False)
        Dim app As Interop.PowerPoint.Application = Engine.PowerPoint.Application

        Dim nodes As List(Of NodeViewModel) = New List(Of NodeViewModel) From {
            New ActivePresentationViewModel(tocProvider.Toc, Me, outlineInfo, app.ActivePresentation, True)
            }
        ' GetPresentations is lazy, but AddRange enumerates it immediately, so the list of other
        ' presentations is captured during construction.
        nodes.AddRange(GetPresentations(Me))
        Children = nodes
    End Sub

    Private Iterator Function GetPresentations(parentNode As NodeViewModel) As IEnumerable(Of NodeViewModel)

        Dim app As Interop.PowerPoint.Application = Engine.PowerPoint.Application
        Dim presentations As Interop.PowerPoint.Presentations = app.Presentations

        For Each pres As Interop.PowerPoint.Presentation In presentations
            ' The active presentation is skipped by reference comparison because it was already
            ' added first, together with the table of contents.
            If pres Is app.ActivePresentation Then
                Continue For
            End If

            Yield New OtherPresentationViewModel(pres.Name, OutlineInfo, parentNode, pres)
        Next
    End Function
End Class

End Namespace
