' Wraps survey answers as tracking metadata and exposes the array passed to the constructor as
' Metadata; every reason constant starts with the same private prefix.
Imports LorviLin.Stats.Tracking

Namespace ExcelExport.ExcelLinkManager.SwitchBackSurvey
    Friend Class AnswerSurveyMetadata
        Implements IMetadata

        Private Const ReasonPrefix As String = "Reason: "

        ''' <summary>
        ''' Public, unlike the reason prefix, because the survey view model joins it to the trimmed
        ''' free-text comment.
        ''' </summary>
        Public Const CommentPrefix As String = "Comment: "
        Public Const SomethingNotWorking As String = ReasonPrefix & "Something not working"
        Public Const FeatureMissing As String = ReasonPrefix & "Function is missing"
        Public Const TooSlow As String = ReasonPrefix & "Too Slow"
        Public Const LookAndFeel As String = ReasonPrefix & "Look and feel"
        Public Const Other As String = ReasonPrefix & "Other"

        Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata

        Public Sub New(values As String())
            Metadata = values
        End Sub
    End Class
End Namespace
