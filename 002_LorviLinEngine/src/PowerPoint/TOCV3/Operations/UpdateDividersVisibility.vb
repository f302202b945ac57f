Imports Microsoft.Office.Core
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.Operations
''' <summary>
''' Agenda step that hides the divider slides the options turn off and shows the others: section
''' dividers follow SectionsHaveSlide and subsection dividers SubSectionsHaveSlide. A hidden divider
''' stays in the deck, so turning the option on again brings it back. Its Label is Nothing.
''' </summary>
Public Class UpdateDividersVisibility
    Implements IAgendaOperation

    Private ReadOnly _presentationAsTocItem As IPresentationAsTocItem

    Public ReadOnly Property Label As String = Nothing Implements IAgendaOperation.Label

    Public Sub New(presentationAsTocItem As IPresentationAsTocItem)
        _presentationAsTocItem = presentationAsTocItem
    End Sub

    Public Sub Execute(uiDispatcher As Tools.Async.IThreadDispatcher, Optional statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay = Nothing) Implements IAgendaOperation.Execute
        For Each section In _presentationAsTocItem.Sections.Values
            ExecuteOnSection(section)
        Next
        Dim subSectionDividersVisible = _presentationAsTocItem.tocOptions.SubSectionsHaveSlide
        For Each subSection In _presentationAsTocItem.SubSectionsWithDivider.Values
            SetVisibility(subSection, subSectionDividersVisible)
        Next
    End Sub

    Public Sub ExecuteOnSection(section As Section)
        SetVisibility(section, _presentationAsTocItem.tocOptions.SectionsHaveSlide)
    End Sub

    Private Sub SetVisibility(divider As TocItem, visible As Boolean)
        Dim slide = _presentationAsTocItem.Pres.Slides(divider.currentSlideIndex)
        slide.SlideShowTransition.Hidden = If(visible, MsoTriState.msoFalse, MsoTriState.msoTrue)
    End Sub
End Class
End Namespace
