Imports LorviLin.Common.Config
Imports LorviLin.Common.Logging

Namespace Feedback
    ''' <summary>
    ''' The ribbon's Feedback button: opens the feedback survey in the browser.
    ''' </summary>
    Public NotInheritable Class FeedbackHelper
        Private Sub New()
        End Sub

        ''' <summary>The survey page, under the support pages of the vendor's site.</summary>
        Public Shared ReadOnly Property FeedbackSurveyAddress As String
            Get
                Return EndPoints.LorviLinSupportAddress & "/feedback"
            End Get
        End Property

        ''' <summary>A browser that cannot be started is logged, not thrown to the ribbon.</summary>
        Public Shared Sub OpenFeedbackSurvey()
            Try
                System.Diagnostics.Process.Start(FeedbackSurveyAddress)
            Catch ex As Exception
                Log.Error("Could not open the feedback survey", ex)
            End Try
        End Sub
    End Class
End Namespace
