' Lists the slicer kinds: basic, date interval and hierarchical.
Namespace PowerBiV2.Model
    Public Enum SlicerType
        Basic
        DateInterval
        Hierarchical
    End Enum
End Namespace
