' Extends Word documents with helpers for AutoSave, save state, window handles and rectangles, and
' shape and table discovery. AutoSave is read and written through late binding, and failures are
' swallowed. GetWindowRectangle measures the window whose handle Hwnd picks by Office version.
' Shape helpers collect items from the body and from text frames of floating autoshapes.
' GetAllShapes walks every linked story through GetAllRanges and then drops duplicate shapes.
Imports Microsoft.Office.Interop.Word
Imports Microsoft.VisualBasic.CompilerServices
Imports Newtonsoft.Json
Imports LorviLin.Engine.Tools.OfficeWrapper
Imports LorviLin.Engine.Tools.WindowsAPI.Accessibility
Imports LorviLin.Engine.Tools.WindowsAPI
Imports System.Diagnostics
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Forms

Namespace Tools.Extensions.Word
Public Module WordDocumentExtension
#Region "CoAuthoring"
    <System.Runtime.CompilerServices.Extension()>
    Public Function SafeGetAutoSave(document As Document) As Boolean
        Try
            ' Late-bound through Object, so this compiles without AutoSaveOn in the interop types;
            ' any runtime failure, including a missing member, yields False.
            Return DirectCast(CObj(document).AutoSaveOn, Boolean)
        Catch
            Return False
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Sub SafeSetAutoSave(document As Document, value As Boolean)
        Try
            ' Same late binding as the getter; errors are ignored, so the setting may silently
            ' stay unchanged.
            CObj(document).AutoSaveOn = value
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' note: remember that you might have to check <see cref="Document.Saved"/>
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ReallySaved(document As Document) As Boolean
        ' A document never written to disk has an empty Path, so it counts as not saved even while
        ' Saved is True.
        Return document.Saved AndAlso Not String.IsNullOrEmpty(document.Path)
    End Function
#End Region

#Region "Windows"

    <System.Runtime.CompilerServices.Extension()>
    Public Function GetWindowRectangle(document As Document) As RectangleF
        Dim window As New WindowsAPI.ManagedWindow(Hwnd(document))
        Return WindowPosition.GetRectangle(window)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function Hwnd(document As Document) As IntPtr
        ' Major version 15 or later, e.g. 16, takes the first branch; 14 falls through to the
        ' window lookup below.
        If Not (OfficeVersionHelper.GetMajorVersionNumber() < 15) Then
            'client hwnd
            Return New IntPtr(document.ActiveWindow.BackwardCompatibleHwnd())
        Else
            'main hwnd
            Dim newWindow = Engine.Word.GetOffice2010ManagedWindow(document.ActiveWindow)
            Return newWindow.Handle
        End If
    End Function

#End Region

#Region "Shapes"
    <System.Runtime.CompilerServices.Extension()>
    Public Function GetInlineShapes(document As Microsoft.Office.Interop.Word.Document) As List(Of InlineShape)
        ' Floating shapes are expanded through InnerShapes, only autoshapes are kept, and the
        ' inline shapes inside each one's text frame are collected.
        Dim floatingBasedInline = document.Shapes.Cast(Of Shape)().
                SelectMany(Function(shape) shape.InnerShapes()).
                Where(Function(shape) shape.Type = Microsoft.Office.Core.MsoShapeType.msoAutoShape).
                SelectMany(Function(shape) shape.TextFrame.ContainingRange.InlineShapes.Cast(Of InlineShape)())
        Dim inlines = document.InlineShapes.Cast(Of InlineShape)
        ' Body inline shapes come first, then those from floating text frames; the whole query
        ' runs here when ToList is called.
        Return inlines.Concat(floatingBasedInline).ToList()
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function GetTables(document As Microsoft.Office.Interop.Word.Document) As List(Of Table)
        ' Same traversal as GetInlineShapes, but collects tables from floating autoshape text
        ' frames instead.
        Dim floatingBasedInline = document.Shapes.Cast(Of Shape).
                SelectMany(Function(shape) shape.InnerShapes()).
                Where(Function(shape) shape.Type = Microsoft.Office.Core.MsoShapeType.msoAutoShape).
                SelectMany(Function(shape) shape.TextFrame.ContainingRange.Tables.Cast(Of Table)())
        Dim inlines = document.Tables.Cast(Of Table)
        Return inlines.Concat(floatingBasedInline).ToList()
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function GetRectangle(document As Microsoft.Office.Interop.Word.Document) As System.Windows.Rect
        Return AccessibilityHelper.GetWindowRect(document)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ToList(documents As Microsoft.Office.Interop.Word.Documents) As List(Of Document)
        Dim ret As New List(Of Document)
        ' Copies eagerly into a new list, so documents opened or closed later do not change the
        ' result.
        For Each document In documents
            ret.Add(CType(document, Microsoft.Office.Interop.Word.Document))
        Next
        Return ret
    End Function

    <DebuggerNonUserCode()>
    <System.Runtime.CompilerServices.Extension()>
    Public Function IsBeingCoAuthored(coAuthoring As CoAuthoring) As Boolean
        ' Two or more authors counts as co-authoring; a sole author, Count 1, gives False.
        Return coAuthoring.Authors.Count >= 2
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Sub CloseAndRelease(ByRef document As Microsoft.Office.Interop.Word.Document)
        ' Marking the document saved before Close keeps Word from prompting, so unsaved changes
        ' are discarded.
        document.Saved = True
        document.Close()
        Marshal.ReleaseComObject(document)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Function GetAllShapes(ByRef document As Document) As IList(Of LorviLin.Engine.Tools.OfficeWrapper.OfficeShape.IShape) 'this is only the object level 1; not 2 if grouped !!!!!
        Dim ret As New List(Of LorviLin.Engine.Tools.OfficeWrapper.OfficeShape.IShape)
        For Each storyRange In GetAllRanges(document)
            ' Floating shapes of each story are wrapped before its inline shapes, which sets the
            ' order the deduplication below sees.
            ret.AddRange(storyRange.ShapeRange.Cast(Of Object).Select(Function(sh) New OfficeShape.WordFloatingShape(DirectCast(sh, Shape))))
            ret.AddRange(storyRange.InlineShapes.Cast(Of Object).Select(Function(sh) New OfficeShape.WordInlineShape(DirectCast(sh, InlineShape))))
        Next
        ' Shapes whose ShapeInfo serializes to identical JSON count as one, and the earliest
        ' occurrence is kept.
        Return ret.GroupBy(Function(shape) JsonConvert.SerializeObject(shape.ShapeInfo)). 'sometimes one shape is returned several times
                    Select(Function(group) group.First()).ToList()
    End Function

#End Region

    Private Iterator Function GetAllRanges(document As Microsoft.Office.Interop.Word.Document) As IEnumerable(Of Microsoft.Office.Interop.Word.Range)
        For Each theStoryRange As Microsoft.Office.Interop.Word.Range In document.StoryRanges
            Do Until theStoryRange Is Nothing
                Yield theStoryRange
                ' StoryRanges gives only the first range of each story type; NextStoryRange
                ' follows its linked ranges until it returns Nothing.
                theStoryRange = theStoryRange.NextStoryRange
            Loop
        Next
    End Function

End Module
End Namespace
