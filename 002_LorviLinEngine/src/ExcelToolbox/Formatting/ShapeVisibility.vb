Imports Microsoft.Office.Core
Imports LorviLin.Common.Attributes

Namespace ExcelToolbox.Formatting
    ''' <summary>
    ''' Persisted with the style library. Renaming or retyping these public fields changes the
    ''' stored form.
    ''' </summary>
    <Serializable, SerializedIn("StyleLibraryPersistence")>
    Public Class ShapeVisibility
        Public Visible As MsoTriState
        Public Pattern As Integer

        ''' <list type="bullet">
        ''' <item><c>Visible</c> : MsoTriState.msoFalse or MsoTriState.msoTrue</item>
        ''' <item><c>Pattern</c> : Optional, Only if visible property is set to MsoTriState.msoTrue, specifies the pattern used to fill the background</item>
        ''' </list>
        Public Sub New(visible As MsoTriState, pattern As Integer)
            Me.Visible = visible
            Me.Pattern = pattern
        End Sub
    End Class
End Namespace
