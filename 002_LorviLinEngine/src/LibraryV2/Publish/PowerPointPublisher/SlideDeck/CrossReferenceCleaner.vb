' Lists the cross-references sitting on chosen slides and, after the user confirms an OK/Cancel
' warning, marks each of them invalid. The one-argument overload selects every slide and hands off
' to the two-argument overload. That overload builds the list once, returns True at once when it
' is empty, and returns False only when the user declines, in which case nothing is marked.
Imports System.Collections.Generic
Imports System.Linq
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Wrappers
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Update
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.VisualBasic

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck
    Public Class CrossReferenceCleaner

        Public Shared Function Clean(presentation As Presentation) As Boolean
            Dim slides As Slides = presentation.Slides
            ' Slide indexes are 1-based, so Range(1, Count) yields 1..Count; a presentation with
            ' no slides gives an empty set, nothing is found, and Clean returns True.
            Dim indexesOfSlidesToClean = Enumerable.Range(1, slides.Count).ToHashSet()

            Return Clean(presentation, indexesOfSlidesToClean)
        End Function

        Public Shared Function Clean(presentation As Presentation, indexesOfSlidesToClean As ICollection(Of Integer)) As Boolean
            Dim crossReferencesToClean As IList(Of ICrossReference) = GetCrossReferencesToClean(presentation, indexesOfSlidesToClean)

            ' No prompt is shown when nothing matches, so the user only sees the warning if
            ' something would actually change.
            If Not crossReferencesToClean.Any() Then
                Return True
            End If

            If Not UserAllowsCleaning() Then
                Return False
            End If

            BreakAll(crossReferencesToClean)

            Return True
        End Function

        Private Shared Function GetCrossReferencesToClean(presentation As Presentation, indexesOfSlidesToClean As ICollection(Of Integer)) As IList(Of ICrossReference)
            Dim presentationWrapper As New PresentationCrossReferences(presentation)
            ' ToList runs the filter once, so the emptiness check and the marking loop work on the
            ' same references and the filter is not repeated.
            Return presentationWrapper.CrossReferences.Where(Function(cr) indexesOfSlidesToClean.Contains(cr.ParentSlideIndex)).ToList()
        End Function

        Private Shared Sub BreakAll(crossReferences As IEnumerable(Of ICrossReference))
            For Each cr In crossReferences
                cr.MarkAsInvalid()
            Next
        End Sub

        Private Shared Function UserAllowsCleaning() As Boolean
            Dim msg As String = Messages.LibraryV2.Publish.CrossReferencesWillBeMarkedAsInvalid
            Dim title As String = Messages.Instance.Common.TitleWarning

            Dim userChoice As MsgBoxResult
            userChoice = LorviLin.Common.UserDialog.ShowMsgBox(msg, MsgBoxStyle.OkCancel, title)
            ' Any result other than Ok is treated as a refusal.
            Return userChoice = MsgBoxResult.Ok
        End Function
    End Class
End Namespace
