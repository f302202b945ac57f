' Turns field values into a list of distinct slide deck ids. The configured inputs are aggregated
' from the field values and split on semicolons, and each piece goes through the injected
' computation. Validity is fixed at construction and depends on the id alone. Any exception is
' logged and returned as Nothing.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.TemplateWizard.Inputs
Imports LorviLin.Engine.PowerPoint.TemplateWizard.TextVariables

Namespace PowerPoint.TemplateWizard.SlideDeckFromLibraryVariables
    Public Class SlideDeckFromLibraryVariable
        Implements IVariable

        Public ReadOnly Property Id As String
        Public ReadOnly Property IsValid As Boolean Implements IVariable.IsValid

        Private ReadOnly Property Inputs As IEnumerable(Of Input)
        Private ReadOnly Property SlideIdComputation As IVariableComputation

        Public Sub New(dto As SlideDeckFromLibraryVariableDTO, slideIdComputation As IVariableComputation, inputs As IEnumerable(Of Input))
            Id = dto.Id

            Me.Inputs = inputs
            Me.SlideIdComputation = slideIdComputation

            ' Only the id's name format decides IsValid; the inputs and the computation are not
            ' checked here.
            IsValid = VariableNameValidator.IsValidName(Id)
        End Sub

        Public Async Function GetSlideDeckIdsAsync(fieldValues As Dictionary(Of String, String)) As Task(Of List(Of String))
            Try
                Dim inputValues = Await Input.GetAggregatedValuesAsync(Inputs, fieldValues)
                Dim splitter As New InputValuesSplitter(";")
                Dim splittedInputValues = splitter.Split(inputValues)

                ' Distinct drops repeated results, so pieces a, b and a give two ids.
                Return splittedInputValues.Select(Function(iv) SlideIdComputation.GetResult(iv)).Distinct().ToList()
            Catch ex As Exception
                Log.Error($"Template Wizard: an error occurred while getting slide deck id for slide part {Id}. {ex.Message}")
                ' Callers receive Nothing rather than an empty list and must check for it.
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
