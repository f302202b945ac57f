' Runs work against PowerPoint presentations through one Application object, and reuses a
' presentation already open at the same full path before opening the file. The callback methods
' open a missing file without a window, read-only or writable, and close only what they opened.
' EnsurePresentationIsOpen leaves the file open in a visible window.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions

Namespace Tools.Powerpoint
    Public Class PresentationHelper
        Implements IPresentationHelper

        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application
        Public Sub New(application As Microsoft.Office.Interop.PowerPoint.Application)
            _application = application
        End Sub
        Private ReadOnly Property Presentations As Microsoft.Office.Interop.PowerPoint.Presentations
            Get
                Return _application.Presentations
            End Get
        End Property
        Public Sub WithOpenedReadOnlyPresentation(presentationPath As String, action As Action(Of Presentation)) Implements IPresentationHelper.WithOpenedReadOnlyPresentation
            WithOpenedPresentation(presentationPath, action, True)
        End Sub
        Public Sub WithOpenedPresentation(presentationPath As String, action As Action(Of Presentation)) Implements IPresentationHelper.WithOpenedPresentation
            WithOpenedPresentation(presentationPath, action, False)
        End Sub
        Private Sub WithOpenedPresentation(presentationPath As String, action As Action(Of Presentation), isReadOnly As Boolean)
            Dim presentation As Presentation = GetOpenPresentationOrNothing(presentationPath)
            ' True when the presentation was already open before this call. The Finally block
            ' closes it only when this is false, so a copy the caller already had open is never
            ' closed. A copy opened here is closed through CloseWithoutSaving even if the action
            ' throws.
            Dim weAreTheOneWhoOpenedIt = presentation IsNot Nothing
            ' An already open presentation is reused as it is, so isReadOnly only takes effect
            ' when the file is opened here.
            presentation = If(presentation, OpenHidden(presentationPath, isReadOnly))
            Try
                action(presentation)
            Finally
                If Not weAreTheOneWhoOpenedIt Then presentation.CloseWithoutSaving()
            End Try
        End Sub
        Private Function GetOpenPresentationOrNothing(templatePath As String) As Microsoft.Office.Interop.PowerPoint.Presentation
            For Each presentation As Presentation In Presentations
                ' Reading FullName can throw for some presentations, and those entries are skipped
                ' so the scan continues. A match needs string equality with the given path.
                Try
                    If presentation.FullName = templatePath Then Return presentation
                Catch
                End Try
            Next
            Return Nothing
        End Function
        Private Function OpenHidden(templatePath As String, isReadOnly As Boolean) As Presentation
            Return Presentations.Open(FileName:=templatePath, ReadOnly:=isReadOnly.ToMsoTriState, Untitled:=MsoTriState.msoFalse, WithWindow:=MsoTriState.msoFalse)
        End Function

        Public Function EnsurePresentationIsOpen(presentationPath As String) As Presentation Implements IPresentationHelper.EnsurePresentationIsOpen
            Dim presentation As Presentation = GetOpenPresentationOrNothing(presentationPath)
            Return If(presentation, OpenVisible(presentationPath))
        End Function
        Private Function OpenVisible(templatePath As String) As Presentation
            Return Presentations.Open(FileName:=templatePath, ReadOnly:=MsoTriState.msoFalse, Untitled:=MsoTriState.msoFalse, WithWindow:=MsoTriState.msoTrue)
        End Function

    End Class
End Namespace
