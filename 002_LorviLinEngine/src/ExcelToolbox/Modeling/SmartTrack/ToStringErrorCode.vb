Namespace ExcelToolbox.Modeling.SmartTrack
    ''' <summary>
    ''' The values under which Excel hands its cell errors to .NET (CVErr codes).
    ''' </summary>
    Public Enum ToStringErrorCode
        Null = -2146826288
        Div0 = -2146826281
        Value = -2146826273
        Ref = -2146826265
        Name = -2146826259
        Num = -2146826252
        NA = -2146826246
        GettingData = -2146826245
        Spill = -2146826243
        Calc = -2146826238
    End Enum
End Namespace
