' Holds one library-shape variable: its id, a validity flag from the name check, the inputs it
' reads values from, and a computation that turns those values into a shape id. GetShapeIdAsync
' first aggregates the inputs' values from the wizard's field values. Only after that does it hand
' the mapped values to the computation.
Imports System.Threading.Tasks
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Engine.PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables
Imports LorviLin.Engine.PowerPoint.TemplateWizard.TextVariables

Namespace PowerPoint.TemplateWizard.ShapeFromLibraryVariables

Public Class ShapeFromLibraryVariable : Implements IVariable

  Public ReadOnly Property Id As String

  Public ReadOnly Property IsValid As Boolean Implements IVariable.IsValid

  Private ReadOnly Property Inputs As IEnumerable(Of Input)

  Private ReadOnly Property ShapeIdComputation As IVariableComputation

  Public Sub New(dto As ShapeFromLibraryVariableDTO, shapeIdComputation As IVariableComputation, inputs As IEnumerable(Of Input))
    Id = dto.Id

    Me.Inputs = inputs
    Me.ShapeIdComputation = shapeIdComputation

    ' Validity depends only on the id passing the name check. The inputs and the computation are
    ' not examined here.
    IsValid = VariableNameValidator.IsValidName(Id)
  End Sub

  Public Async Function GetShapeIdAsync(fieldValues As Dictionary(Of String, String)) As Task(Of String)
    Dim mappedValues = Await Input.GetAggregatedValuesAsync(Inputs, fieldValues)
    Return ShapeIdComputation.GetResult(mappedValues)
  End Function

End Class

End Namespace
