Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Wrappers

Namespace PowerPoint.CrossReferencing.Update
    ''' <summary>
    ''' The cross-references of a presentation: the hyperlinks of its slides that are non-void or
    ''' void cross-references, listed before any is changed.
    ''' </summary>
    Public Class PresentationCrossReferences
        Implements IPresentation

        Private ReadOnly _presentation As Microsoft.Office.Interop.PowerPoint.Presentation

        Public Sub New(presentation As Microsoft.Office.Interop.PowerPoint.Presentation)
            _presentation = presentation
        End Sub

        Public ReadOnly Property CrossReferences As IEnumerable(Of ICrossReference) Implements IPresentation.CrossReferences
            Get
                Dim found As New List(Of ICrossReference)
                For Each slide As Microsoft.Office.Interop.PowerPoint.Slide In _presentation.Slides
                    For Each hyperlink As Microsoft.Office.Interop.PowerPoint.Hyperlink In slide.Hyperlinks
                        Dim wrapper As New HyperlinkWrapper(hyperlink)
                        If wrapper.IsNonVoidCrossReference Then
                            found.Add(New NonVoidCrossReference(wrapper))
                        ElseIf wrapper.IsVoidCrossReference Then
                            found.Add(New VoidCrossReference(wrapper))
                        End If
                    Next
                Next
                Return found
            End Get
        End Property
    End Class
End Namespace
