Imports DotNetMatrix

Namespace Tools.Matrix.ParetoFilter
    Public Module ParetoFilter
        ''' <summary>
        ''' Scales each criterion column to 0..1 (min-max), then grades each row as the
        ''' preference-weighted sum. The caller's matrix is overwritten with the scaled values.
        ''' preferences needs one weight per column. An empty matrix makes Min throw.
        ''' </summary>
        Public Function ComputeSolutionGrades(solutions As GeneralMatrix, preferences() As Double) As Double()
            Dim nombreSolutions = solutions.RowDimension
            Dim nombreCriteres = solutions.ColumnDimension

            Dim minimumCriteres(nombreCriteres - 1) As Double
            Dim maximumCriteres(nombreCriteres - 1) As Double

            'Find the minimum and max for each criterion in the solutions matrix
            For criteria = 0 To nombreCriteres - 1

                minimumCriteres(criteria) = solutions.GetMatrix(0, nombreSolutions - 1, {criteria}).Array().SelectMany(Function(t) t).Min()
                maximumCriteres(criteria) = solutions.GetMatrix(0, nombreSolutions - 1, {criteria}).Array().SelectMany(Function(t) t).Max()
            Next

            'Transform the solutions matrix using the minimum and maximum per criterion for computing the solutions grades
            For solution = 0 To nombreSolutions - 1
                For criterion = 0 To nombreCriteres - 1
                    Dim diff = maximumCriteres(criterion) - minimumCriteres(criterion)
                    ' A constant column has diff 0, so its entries become 0 instead of dividing by
                    ' zero. Example: a column of 10, 20, 30 becomes 0, 0.5, 1.
                    Dim newElementValue As Double = (solutions.GetElement(solution, criterion) - minimumCriteres(criterion)) / If(Not diff = 0, diff, 1)
                    solutions.SetElement(solution, criterion, newElementValue)
                Next
            Next

            'transform the preference in matrix for performing the matricial calculation
            Dim preferencesMatrix = New GeneralMatrix(New Double()() {preferences})

            'Do the matricial multiplication between solutions and the transposes preference matrix, and transpose the result
            Dim solutionGrades = solutions.Multiply(preferencesMatrix.Transpose()).Transpose().Array()
            'the result is a one line two dimensional array, so return the first line
            Return solutionGrades(0)
        End Function
    End Module
End Namespace
