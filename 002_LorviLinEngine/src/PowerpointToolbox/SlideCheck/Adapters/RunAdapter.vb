' Adapts a PowerPoint text run for the slide checks: its font is exposed through IRunAdapter, and
' clearing highlight uses PowerPoint's Clear Formatting command, then restores the font style.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles
Namespace PowerpointToolbox.SlideCheck.Adapters
    Friend Class RunAdapter : Inherits TextRangeAdapter : Implements IRunAdapter
        Public Sub New(textRange As Microsoft.Office.Interop.PowerPoint.TextRange, textRange2 As Microsoft.Office.Core.TextRange2)
            MyBase.New(textRange, textRange2)
        End Sub

        ''' <summary>
        ''' Explicit interface implementation that forwards to the inherited Font property.
        ''' </summary>
        Private Property IRunAdapter_Font As Common.Style.FontStyle Implements IRunAdapter.Font
            Get
                Return Font
            End Get
            Set(value As Common.Style.FontStyle)
                Font = value
            End Set
        End Property

        Public Sub ClearHighlight() Implements IRunAdapter.ClearHighlight
            ' Captures the current font style before the formatting is cleared, so it can be
            ' reapplied afterwards.
            Dim fs = Styles.Serializable.FontStyle.From(Me.TextRange.Font, New Creators.ColorStyleCreator)

            ' ExecuteMso acts on the current selection, so the run must be selected first.
            Me.TextRange.Select()
            Engine.PowerPoint.Application.CommandBars.ExecuteMso("ClearFormatting")
            ' Reapplies the captured style after Clear Formatting has run.
            fs.ApplyIfDifferentTo(Me.TextRange.Font)
        End Sub
    End Class
End Namespace
