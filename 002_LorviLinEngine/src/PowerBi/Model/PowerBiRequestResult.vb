Namespace PowerBi.Model

    ''' <summary>
    ''' Result of a PowerBI Request
    ''' </summary>
    Friend Class PowerBiRequestResult(Of T)
        ''' <summary>
        ''' Value keeps the default of T until it is assigned, for example Nothing or zero.
        ''' </summary>
        Public Property Value() As T

    End Class
End Namespace
