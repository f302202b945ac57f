Namespace PowerpointToolbox.TOCV3
    Public NotInheritable Class ThreeLevelTocHelper
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Subsections of subsections are drawn by the base algorithm only: an algorithm with its
        ''' own options (its own dividers) keeps to two levels.
        ''' </summary>
        Public Shared Function IsThreeLevelTocAllowed(customAlgoOptions As TOCalgorithm.SpecificAlgoOptions) As Boolean
            Return customAlgoOptions IsNot Nothing AndAlso customAlgoOptions.GetType() Is GetType(TOCalgorithm.SpecificAlgoOptions)
        End Function
    End Class
End Namespace
