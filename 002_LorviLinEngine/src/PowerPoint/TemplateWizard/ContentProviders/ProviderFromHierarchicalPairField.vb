' Supplies one value from the pair currently selected in a hierarchical-pair wizard field. The
' configured selection picks the main id, sub id, main label or sub label. The unfiltered path
' maps the input id to an empty string when no pair is selected. GetItemValueWithFilter returns
' empty when filtering is enabled and the field is marked Ignored.
Imports System.ComponentModel
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Apis.Methods
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields

Namespace PowerPoint.TemplateWizard.ContentProviders
Public Class ProviderFromHierarchicalPairField
    Inherits ProviderFromField

    Private ReadOnly _itemSelection As HierarchicalPairItemSelection

    Public Sub New(field As IUserInput, itemSelection As HierarchicalPairItemSelection, Optional filterApplication As WizardFieldFilterApplication = WizardFieldFilterApplication.ApplyFilter)

        MyBase.New(field, filterApplication)

        _itemSelection = itemSelection
    End Sub

    Protected Overrides Function GetInputValuesWithoutFilterAsync(inputId As String) As Task(Of InputValues)
        ' This guard is needed because GetItemValue dereferences SelectedPair without a null
        ' check.
        If DirectCast(Field, WizardFieldHierarchicalPairs).SelectedPair Is Nothing Then
            Return Task.FromResult(New InputValues From {
                    {inputId, String.Empty}
                })
        End If

        Dim itemValue As String = GetItemValue()

        Dim inputValues As New InputValues From {
            {inputId, itemValue}
        }

        Return Task.FromResult(inputValues)
    End Function

    ''' <summary>
    ''' Returns empty only when filtering is on and the field is ignored; otherwise it returns the
    ''' selected pair's chosen value.
    ''' </summary>
    Friend Function GetItemValueWithFilter() As String
        If _filterApplication = WizardFieldFilterApplication.ApplyFilter AndAlso Field.Ignored Then
            Return String.Empty
        End If

        Return GetItemValue()
    End Function
    ''' <summary>
    ''' Field must be a WizardFieldHierarchicalPairs, or DirectCast throws.
    ''' </summary>
    Private Function GetItemValue() As String
        Dim selectedPair = DirectCast(Field, WizardFieldHierarchicalPairs).SelectedPair

        Select Case _itemSelection
            Case HierarchicalPairItemSelection.TakeMain
                Return selectedPair.Key.MainId
            Case HierarchicalPairItemSelection.TakeSub
                Return selectedPair.Key.SubId
            Case HierarchicalPairItemSelection.TakeMainName
                Return selectedPair.Label
            Case HierarchicalPairItemSelection.TakeSubName
                Return selectedPair.SubLabel
            ' Reached only by a selection value outside the four handled members.
            Case Else
                Throw New InvalidEnumArgumentException("_itemSelection")
        End Select
    End Function
End Class
End Namespace
