' Nullable number field with an editing flag, raising NumberChanged with the new value in points.
Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
    Public Interface INumberSelectorViewModel
        Property NumberValue As Double?
        Property IsEditingField As Boolean

        Event NumberChanged(newNumberInPoints As Double)
    End Interface
End Namespace
