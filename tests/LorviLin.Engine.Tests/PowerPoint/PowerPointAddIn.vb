Imports MsPowerPoint = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint
    ''' <summary>
    ''' The add-in loaded in the PowerPoint stand-in as VSTO loads it (ribbon object, ribbon XML,
    ''' startup, the ribbon's onLoad), so that a job's test calls the engine member its ribbon
    ''' control calls, behind the licence check as a try of the job does.
    ''' </summary>
    Friend Module PowerPointAddIn
        Friend Sub LoadAddIn(application As MsPowerPoint.Application)
            Load(New OfficeAddin.PowerPointAddIn.ThisAddIn(application), "Microsoft.PowerPoint.Presentation")
        End Sub
    End Module
End Namespace
