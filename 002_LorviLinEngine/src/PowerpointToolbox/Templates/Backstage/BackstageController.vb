Namespace PowerpointToolbox.Templates.Backstage
    ''' <summary>
    ''' The templates shown in PowerPoint's backstage (File > New) come from the ribbon's
    ''' callbacks, which Office calls again once the ribbon is invalidated.
    ''' </summary>
    Public NotInheritable Class BackstageController
        Private Sub New()
        End Sub

        Public Shared Sub Refresh()
            OfficeAddin.LorviLinRibbon.TryInvalidateRibbon()
        End Sub
    End Class
End Namespace
