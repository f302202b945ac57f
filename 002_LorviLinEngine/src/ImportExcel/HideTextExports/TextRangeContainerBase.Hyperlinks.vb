Namespace ImportExcel.HideTextExports
    Partial Public MustInherit Class TextRangeContainerBase

        ''' <summary>The shape tag that keeps the backup of the hyperlinks taken off the shape.</summary>
        Protected Const Tag As String = "LorviLinHyperlinksBackup"

        ''' <summary>The slide shape whose text holds the hyperlinks.</summary>
        Protected ReadOnly Property ParentShape As Microsoft.Office.Interop.PowerPoint.Shape

        Protected ReadOnly Property Presentation As PresentationWrapper

        ''' <summary>Puts back the hyperlinks kept in the shape's tag; returns what failed.</summary>
        Friend MustOverride Function RecoverLorviLinHyperlinks() As List(Of IHyperlinkRecoveryError) Implements ITextRangeContainer.RecoverLorviLinHyperlinks

        ''' <summary>Takes the hyperlinks off the shape's text, keeping a backup in the shape's tag.</summary>
        Friend MustOverride Sub RemoveLorvilinHyperlinks()

        Public Sub HideLorvilinHyperlinks() Implements ITextRangeContainer.HideLorvilinHyperlinks
            RemoveLorvilinHyperlinks()
        End Sub
    End Class
End Namespace
