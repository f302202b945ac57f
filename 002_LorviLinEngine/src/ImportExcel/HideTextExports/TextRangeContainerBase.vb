' Base for wrappers that hold a PowerPoint shape, its slide index and its presentation, all set by
' the constructor. ContainsHyperlinksBackup is true only when the given shape has a non-empty
' value under the Tag name.
Option Explicit On
Option Strict On
Option Infer Off

Imports LorviLin.Engine.Tools.PowerPoint.Shapes

Namespace ImportExcel.HideTextExports
Partial Public MustInherit Class TextRangeContainerBase
  Implements ITextRangeContainer

  Protected Property SlideIndex As Integer

  Public Sub New(parentShape As Microsoft.Office.Interop.PowerPoint.Shape, index As Integer, presentation As PresentationWrapper)
    Me.ParentShape = parentShape
    Me.SlideIndex = index
    Me.Presentation = presentation
  End Sub

  Protected Function ContainsHyperlinksBackup(s As Microsoft.Office.Interop.PowerPoint.Shape) As Boolean
    Return Not String.IsNullOrEmpty(s.Tags(Tag))
  End Function

End Class
End Namespace
