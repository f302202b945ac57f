''' <summary>
''' Screenshot outcome with explicit values 1 and 2, so no member equals 0.
''' </summary>
Public Enum ScreenshotResultType
    Success = 1
    Failure = 2
End Enum
