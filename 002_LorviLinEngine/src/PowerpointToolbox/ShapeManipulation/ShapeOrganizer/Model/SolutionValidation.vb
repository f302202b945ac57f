' Decides whether a computed solution keeps its shapes inside the container under a margin mode.
' It requires non-negative spacing in both directions, and the solution type picks which spacing
' getters are used. IsValid is the only entry point: the constructor is private, so each call
' builds a throwaway instance holding the margin mode that every check reads. A solution type
' missing from both Select blocks is rejected.
Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
    ''' <summary>
    ''' Valide the solution -> shape does not displayed outside of the container
    ''' </summary>
    Friend Class SolutionValidation
        ''' <summary>
        ''' Set only by IsValid right after construction; every spacing getter receives it.
        ''' </summary>
        Private _marginMode As ArrangeMarginModes

        Private Sub New()
        End Sub

        Friend Shared Function IsValid(ByVal sol As Solution, ByVal marginMode As ArrangeMarginModes) As Boolean
            Dim val As New SolutionValidation
            val._marginMode = marginMode

            ' AndAlso short-circuits, so the column check runs only when the line check passes.
            Return val.ValidateLine(sol) AndAlso val.ValidateColumn(sol)
        End Function

        Private Function ValidateLine(ByVal sol As Solution) As Boolean
            Select Case sol.Type
                Case SolutionType.RectangleBased
                    Return ValidateLineRectangleBased(sol)
                Case SolutionType.LineBased, SolutionType.FillLine
                    Return ValidateLineLineBased(sol)
                Case SolutionType.ColumnBased, SolutionType.FillColumn
                    Return ValidateLineColumnBased(sol)
            End Select

            ' Reached only for a type not matched above, which makes the whole validation fail.
            Return False
        End Function

        Private Function ValidateColumn(ByVal sol As Solution) As Boolean
            Select Case sol.Type
                Case SolutionType.RectangleBased
                    Return ValidateColumnRectangle(sol)
                Case SolutionType.LineBased, SolutionType.FillLine
                    Return ValidateColumnLineBased(sol)
                Case SolutionType.ColumnBased, SolutionType.FillColumn
                    Return ValidateColumnColumnBased(sol)
            End Select

            Return False
        End Function

        Private Function ValidateColumnLineBased(ByVal sol As Solution) As Boolean
            ' Each line is checked separately, so one line with negative horizontal spacing
            ' rejects the solution; with zero lines the loop does nothing and the check passes.
            For line = 0 To sol.GetLineCount - 1
                If sol.GetHorizontalSpacingForLineBasedSolution(line, _marginMode) < 0 Then
                    Return False
                End If
            Next

            Return True
        End Function

        Private Function ValidateColumnRectangle(ByVal sol As Solution) As Boolean
            Return sol.GetVerticalSpacingForRectangleSolution(_marginMode) >= 0
        End Function

        Private Function ValidateLineColumnBased(ByVal sol As Solution) As Boolean
            For column = 0 To sol.GetColumnCount
                If sol.GetVerticalSpacingForColumnBasedSolution(column, _marginMode) < 0 Then
                    Return False
                End If
            Next

            Return True
        End Function

        Private Function ValidateColumnColumnBased(ByVal sol As Solution) As Boolean
            ' Column-based solutions mirror line-based ones: here horizontal spacing is one value
            ' for the whole solution, and vertical spacing is checked per column.
            Return sol.GetHorizontalSpacingForColumnBasedSolution(_marginMode) >= 0
        End Function

        Private Function ValidateLineRectangleBased(ByVal sol As Solution) As Boolean
            Return sol.GetHorizontalSpacingForRectangleSolution(_marginMode) >= 0
        End Function

        Private Function ValidateLineLineBased(ByVal sol As Solution) As Boolean
            ' Line-based and fill-line solutions need only one vertical spacing value, while
            ' horizontal spacing is checked per line in ValidateColumnLineBased.
            Return sol.GetVerticalSpacingForLineBasedSolution(_marginMode) >= 0
        End Function
    End Class
End Namespace
