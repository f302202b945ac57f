' Reports an outcome to the user as a single success flag.
Namespace PowerpointToolbox.Anonymizing
    Public Interface IReporter
        Sub ReportToUser(success As Boolean)
    End Interface
End Namespace
