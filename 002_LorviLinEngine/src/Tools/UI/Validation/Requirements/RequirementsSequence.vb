' Ordered set of requirements, checked in the order they were passed or added.
' GetFirstFailingRequirement stops at the first unmet one and returns Nothing when all are met or
' the list is empty.
Namespace Tools.UI.Validation.Requirements
Public Class RequirementsSequence
    Private ReadOnly _requirements As List(Of IRequirement)

    Public Sub New(ParamArray requirements As IRequirement())
        _requirements = requirements.ToList
    End Sub

    Public Function GetFirstFailingRequirement() As IRequirement
        Return _requirements.FirstOrDefault(Function(requirement) Not requirement.IsMet())
    End Function

    Public Sub Add(requirement As IRequirement)
        _requirements.Add(requirement)
    End Sub

    Public Function HasAnyRequirements() As Boolean
        Return _requirements.Any()
    End Function
End Class
End Namespace
