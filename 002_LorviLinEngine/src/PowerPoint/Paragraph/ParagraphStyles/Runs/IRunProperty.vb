' Declares a single run-level property that applies itself to a text range passed in as the
' paragraph.
Imports LorviLin.Engine.PowerPoint.Paragraph.ParagraphStyles.Runs

Namespace PowerPoint.Paragraph.ParagraphStyles.Runs
Public Interface IRunProperty
    Sub Apply(paragraph As Microsoft.Office.Interop.PowerPoint.TextRange)
End Interface
End Namespace
