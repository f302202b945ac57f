Imports LorviLin.Engine.Tools.Excel.FormulaAnalysis

Namespace ExcelToolbox.Modeling.SmartTrack
    ''' <summary>A part of a formula's text: where it starts (0 for the first character) and how long it is.</summary>
    Public Class SubStringPosition

        Public ReadOnly Property Start As Integer
        Public ReadOnly Property Length As Integer

        Public Sub New(start As Integer, length As Integer)
            Me.Start = start
            Me.Length = length
        End Sub

        ''' <summary>The place of a block or a precedent in the formula it was read from.</summary>
        Public Sub New(part As FormulaPart)
            Me.New(part.PositionInFomula, If(part.TextInFormula, String.Empty).Length)
        End Sub
    End Class
End Namespace
