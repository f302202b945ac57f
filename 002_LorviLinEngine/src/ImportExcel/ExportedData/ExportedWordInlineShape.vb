' Wraps a Word inline shape behind the IExportedWordShape contract, so export code can handle it
' like other exported shapes. Height, width, aspect-ratio lock and alternative text read and write
' straight through to the COM object. The application, containing range and ID are captured once,
' at construction. The ID joins the story type, the start position and the document's full name,
' so it reflects where the shape sat when it was wrapped. ToLorviLinLink hands the wrapper to
' LorviLinLinkWordShape, which tries to turn it into a link.
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports Microsoft.Office.Interop

Namespace ImportExcel.ExportedData
Public Class ExportedWordInlineShape
    Implements IExportedWordShape

    Public Sub New(wordInlineShape As MsWord.InlineShape)
        InLineShape = wordInlineShape
        Application = wordInlineShape.Application
        Name = ""
        ContainingRange = InLineShape.Range
        ' For example, a shape starting at character 120 of the main text story (story type 1)
        ' gets "1_120_" followed by the document's full name. ParentDocument supplies that name
        ' from the shape range's Parent.
        ID = ContainingRange.StoryType & "_" & ContainingRange.Start & "_" & ParentDocument.FullName
    End Sub
    Public ReadOnly Property ShapeType As ExportedWordShapeType = ExportedWordShapeType.Inline Implements IExportedWordShape.ShapeType
    Public ReadOnly Property InLineShape As MsWord.InlineShape
    Public Property AlternativeText As String Implements IExportedWordShape.AlternativeText
        Get
            Return InLineShape.AlternativeText
        End Get
        Set(value As String)
            InLineShape.AlternativeText = value
        End Set
    End Property

    Public ReadOnly Property Application As MsWord.Application Implements IExportedWordShape.Application
    Public Property Height As Single Implements IExportedWordShape.Height
        Get
            Return InLineShape.Height
        End Get
        Set(value As Single)
            InLineShape.Height = value
        End Set
    End Property

    Public Property LockAspectRatio As Boolean Implements IExportedWordShape.LockAspectRatio
        Get
            Return InLineShape.LockAspectRatio
        End Get
        Set(value As Boolean)
            InLineShape.LockAspectRatio = value
        End Set
    End Property

    Public ReadOnly Property Name As String Implements IExportedShape.Name

    Public Property Width As Single Implements IExportedWordShape.Width
        Get
            Return InLineShape.Width
        End Get
        Set(value As Single)
            InLineShape.Width = value
        End Set
    End Property

    Public ReadOnly Property ContainingRange As MsWord.Range Implements IExportedWordShape.ContainingRange
    Public ReadOnly Property ID As String Implements IExportedData.ID
    Private ReadOnly Property ParentDocument As MsWord.Document
        Get
            Dim rng As MsWord.Range = InLineShape.Range
            Return rng.Parent
        End Get
    End Property

    Public Sub Delete() Implements IExportedWordShape.Delete
        InLineShape.Delete()
    End Sub

    ''' <summary>
    ''' Skips the release when the shape is Nothing, whereas ReleaseUnderlyingComObject releases it
    ''' without that check.
    ''' </summary>
    Public Sub Release() Implements IExportedData.Release
        If InLineShape IsNot Nothing Then Runtime.InteropServices.Marshal.ReleaseComObject(InLineShape)
    End Sub

    Public Sub [Select]() Implements IExportedShape.[Select]
        InLineShape.Select()
    End Sub

    Public Sub [Goto]() Implements IExportedShape.[Goto]
        ' Scrolls first so the shape is visible in the active window, then selects it.
        Application.ActiveWindow.ScrollIntoView(InLineShape)
        [Select]()
    End Sub

    Public Function ToLorviLinLink() As ILorviLinLink Implements IExportedData.ToLorviLinLink
        Return LorviLinLinkWordShape.TryToCastAsLink(Me)
    End Function


    Public Sub ReleaseUnderlyingComObject() Implements IExportedWordShape.ReleaseUnderlyingComObject
        Runtime.InteropServices.Marshal.ReleaseComObject(InLineShape)
    End Sub

    Public Function StoryTypeIsSupported() As Boolean
        ' Returns False only for text frame and comment stories; any other story type counts as
        ' supported.
        Dim storyType As MsWord.WdStoryType = ContainingRange.StoryType
        Return storyType <> MsWord.WdStoryType.wdTextFrameStory AndAlso storyType <> MsWord.WdStoryType.wdCommentsStory
    End Function
End Class
End Namespace
