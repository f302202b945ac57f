' Describes a numbering scheme for agenda labels, in which each function turns section and
' subsection indices into label text. Labels can be built for a section alone, a section inside a
' subsection label, a subsection alone, or both together, and HasSectionLabelInSubsectionLabel
' reports whether the section part is included.
Namespace PowerPoint.TOCV3.Options.NumberingTypes
Public Interface INumberingType
    ReadOnly Property Name() As String
    ReadOnly Property Type() As PowerpointToolbox.TOCV3.NumberingOptions.NumberingTypes
    ReadOnly Property HasSectionLabelInSubsectionLabel As Boolean
    Function GetSectionAloneLabel(index As Integer) As String
    Function GetSectionLabelInSubsectionLabel(index As Integer) As String
    Function GetSubsectionAloneLabel(subsectionIndex As Integer) As String
    Function GetWholeSubsectionLabel(sectionIndex As Integer, subsectionIndex As Integer) As String
End Interface
End Namespace
