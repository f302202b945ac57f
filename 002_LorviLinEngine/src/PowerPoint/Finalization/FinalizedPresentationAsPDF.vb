' Wraps an exported PDF by its path and display name. Mailing sends the file with that name as the
' subject. Opening passes the path to Process.Start, so the shell opens it with the program
' registered for the file type.
Imports LorviLin.Common.Extensions

Namespace PowerPoint.Finalization
    Public Class FinalizedPresentationAsPDF
        Implements IFinalizedPresentation

        Public ReadOnly Property FinalNameWithoutExtension As String

        Public ReadOnly Property FilePath As String

        Public Sub New(filePath As String, finalNameWithoutExtension As String)
            MyBase.New()
            Me.FilePath = filePath
            Me.FinalNameWithoutExtension = finalNameWithoutExtension
        End Sub

        Public Sub SendAsMail() Implements IFinalizedPresentation.SendAsMail
            Tool.MailHelper.SendMailWithAttachment(FinalNameWithoutExtension, FilePath.Yield())
        End Sub

        Public Sub Open() Implements IFinalizedPresentation.Open
            Process.Start(FilePath)
        End Sub
    End Class
End Namespace
