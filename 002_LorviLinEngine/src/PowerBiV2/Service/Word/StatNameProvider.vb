Namespace PowerBiV2.Service.Word
    ''' <summary>
    ''' The usage statistics of Power BI links in Word: the actions named with the WRD prefix.
    ''' </summary>
    Public Class StatNameProvider
        Inherits PowerPoint.StatNameProvider

        Public Sub New()
            MyBase.New("WRD")
        End Sub
    End Class
End Namespace
