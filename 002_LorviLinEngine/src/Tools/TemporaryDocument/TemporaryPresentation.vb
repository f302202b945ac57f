Imports System.IO
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace Tools.TemporaryDocument

    ''' <summary>
    ''' A copy of a presentation, opened without a window in a temporary file; closed and deleted
    ''' when disposed.
    ''' </summary>
    Public Class TemporaryPresentation
        Inherits TemporaryDocumentFile

        Private Shared ReadOnly OpenCopies As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Public ReadOnly Property Presentation As Presentation

        Private Sub New(source As FileInfo, application As Application)
            MyBase.New(source)
            Presentation = Open(application)
        End Sub

        Private Sub New(source As Presentation, format As PpSaveAsFileType)
            MyBase.New(ExtensionOf(source, format))
            source.SaveCopyAs(File.FullName, format)
            Presentation = Open(source.Application)
        End Sub

        Public Shared Function FromCopyOf(file As FileInfo) As TemporaryPresentation
            Return New TemporaryPresentation(file, Engine.PowerPoint.Application)
        End Function

        Public Shared Function FromCopyOf(presentation As Presentation, format As PpSaveAsFileType) As TemporaryPresentation
            Return New TemporaryPresentation(presentation, format)
        End Function

        Public Shared Function PptxFromCopyOf(presentation As Presentation) As TemporaryPresentation
            Return New TemporaryPresentation(presentation, PpSaveAsFileType.ppSaveAsOpenXMLPresentation)
        End Function

        ''' <summary>True for a presentation opened by a TemporaryPresentation that is not disposed yet.</summary>
        Public Shared Function IsOpenCopy(presentation As Presentation) As Boolean
            SyncLock OpenCopies
                Return OpenCopies.Contains(presentation.FullName)
            End SyncLock
        End Function

        ''' <summary>Closes the windows a caller opened on the copy.</summary>
        Public Sub EnsurePresentationIsHidden()
            For Each window As DocumentWindow In Presentation.Windows.Cast(Of DocumentWindow)().ToList()
                window.Close()
            Next
        End Sub

        Private Function Open(application As Application) As Presentation
            SyncLock OpenCopies
                OpenCopies.Add(File.FullName)
            End SyncLock
            Return application.Presentations.Open(File.FullName, ReadOnly:=MsoTriState.msoFalse, Untitled:=MsoTriState.msoFalse, WithWindow:=MsoTriState.msoFalse)
        End Function

        Protected Overrides Sub CloseDocument()
            SyncLock OpenCopies
                OpenCopies.Remove(File.FullName)
            End SyncLock
            If Presentation Is Nothing Then Return
            Presentation.Saved = MsoTriState.msoTrue
            Presentation.Close()
        End Sub

        Private Shared Function ExtensionOf(source As Presentation, format As PpSaveAsFileType) As String
            Select Case format
                Case PpSaveAsFileType.ppSaveAsOpenXMLPresentation : Return ".pptx"
                Case PpSaveAsFileType.ppSaveAsOpenXMLPresentationMacroEnabled : Return ".pptm"
                Case Else
                    Dim extension As String = Path.GetExtension(source.FullName)
                    Return If(String.IsNullOrEmpty(extension), ".pptx", extension)
            End Select
        End Function

    End Class

End Namespace
