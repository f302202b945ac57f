' Template data for display: name, description, last edit date as text, ID, flags for default,
' dynamic and new-or-modified, and its menu view model.
Namespace PowerpointToolbox.Templates.UI
Public Interface ITemplateViewModel
    ReadOnly Property Name As String
    ReadOnly Property Description As String
    ReadOnly Property LastEditionDate As String
    ReadOnly Property IsDefault As Boolean
    ReadOnly Property Id As String
    ReadOnly Property IsDynamic As Boolean
    ReadOnly Property IsNewOrModified As Boolean
    ReadOnly Property TemplateMenuViewModel As TemplateMenuViewModel
End Interface
End Namespace
