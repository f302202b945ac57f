Imports LorviLin.Common.Attributes

Namespace Config.UpdateSystem


    ''' <summary>
    ''' Success is zero, so an unset status reads as Success.
    ''' </summary>
    Public Enum OperationStatus
        Success
        Aborted         'part of operation was not processed
        FailedCopy
        FailedAccessRights
        OpError         'unknown / miscellaneous error
        PathTooLong
    End Enum

    <SerializedIn("Content of .LorviLin files (legacy)", Method.None)>
    <SerializedIn("Content of .LorviLin files (4.2.3.0 onwards)", Method.XmlSerialization)>
    Public Enum UpdateInfoStatus
        'In order in which they appear to reflect positives
        Last 'Also known as Pending
        Installed
        Old
    End Enum

End Namespace
