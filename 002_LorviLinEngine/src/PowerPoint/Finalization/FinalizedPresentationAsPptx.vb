' Wraps an exported PPTX by its path, its display name and the PowerPoint application that saved
' it. Mailing sends the file with the name as the subject, and opening reloads the file inside
' that same application.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions

Namespace PowerPoint.Finalization
    Public Class FinalizedPresentationAsPptx
        Implements IFinalizedPresentation

        Public ReadOnly Property FinalNameWithoutExtension As String

        Public ReadOnly Property FilePath As String

        Private ReadOnly Property ApplicationPpt As Application

        Public Sub New(filePath As String, finalNameWithoutExtension As String, applicationPpt As Application)
            Me.FilePath = filePath
            Me.FinalNameWithoutExtension = finalNameWithoutExtension
            Me.ApplicationPpt = applicationPpt
        End Sub

        Public Sub SendAsMail() Implements IFinalizedPresentation.SendAsMail
            Tool.MailHelper.SendMailWithAttachment(FinalNameWithoutExtension, FilePath.Yield())
        End Sub

        Public Sub Open() Implements IFinalizedPresentation.Open
            ' The arguments open it editable rather than read-only, as a titled file rather than
            ' an untitled copy, and in a visible window.
            ApplicationPpt.Presentations.Open(FilePath, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoTrue)
        End Sub

    End Class
End Namespace
