' Backs up and restores the hyperlinks in a PowerPoint table's cells by storing them in a tag on
' the table shape. RemoveLorvilinHyperlinks walks the cells row by row and points _currentLocation
' at each one. It appends any backup that a TextRangeCleaner returns, paired with that location,
' to an XML list kept under Tag. RecoverLorviLinHyperlinks parses that list, deletes the tag,
' finds each recorded cell again and hands its backup back. It collects one error for each cell
' that is missing or fails to restore.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Collections.Generic
Imports Microsoft.Office.Core
Imports LorviLin.Engine.Tools.PowerPoint.Shapes

Namespace ImportExcel.HideTextExports
Partial Public Class TableWrapper : Inherits TextRangeContainerBase

  Public Sub New(sh As Microsoft.Office.Interop.PowerPoint.Shape, slideIndex As Integer, presentation As PresentationWrapper)
    MyBase.New(sh, slideIndex, presentation)
    ' One location object, moved to each cell in turn by RemoveLorvilinHyperlinks.
    Me._currentLocation = New ExportPrintMode.CellLocation()
  End Sub

  ''' <summary>
  ''' Recover hyperlinks 
  ''' </summary>
  ''' <returns>Error list</returns>
  Friend Overrides Function RecoverLorviLinHyperlinks() As List(Of IHyperlinkRecoveryError)
    Dim errors As New List(Of IHyperlinkRecoveryError)()
    Dim slide As Microsoft.Office.Interop.PowerPoint.Slide = DirectCast(Me.ParentShape.Parent, Microsoft.Office.Interop.PowerPoint.Slide)
    Dim t As Microsoft.Office.Interop.PowerPoint.Tags = Me.ParentShape.Tags
    If ContainsHyperlinksBackup(Me.ParentShape) Then
      Dim links As List(Of ExportPrintMode.SerializableTableTuple)
      Try
        ' If parsing fails, the call ends with one shape-level error. The tag is deleted only
        ' after this point, so the backup stays on the shape.
        links = DeserializeTableTuples(t(Tag))
      Catch
        LorviLin.Common.Logging.Log.[Error](String.Format("Couldn't retrieve tag on slide number {0}", slide.SlideNumber))
        errors.Add(New ShapeHyperlinkRecoveryError(Me.ParentShape, New List(Of SubHyperlinkRecoveryError)))
        Return errors
      End Try
      ' From here each backup is applied at most once: a cell that fails is reported, but its
      ' stored links are already gone from the shape.
      t.Delete(Tag)
      Dim tbl As Microsoft.Office.Interop.PowerPoint.Table = Me.ParentShape.Table
      For Each l As ExportPrintMode.SerializableTableTuple In links
        ' Nothing when the recorded position no longer exists, for example row 5 of a table that
        ' now has four rows.
        Dim c As Microsoft.Office.Interop.PowerPoint.Shape = TryGetCellShape(tbl, l)
        If c Is Nothing Then
          errors.Add(New TableHyperlinkRecoveryError(tbl, l))
          Continue For
        End If
        ' Cells with no text frame, or with an empty one, are skipped without adding an error.
        If c.HasTextFrame = MsoTriState.msoFalse Then
          Continue For
        End If
        Dim tf As Microsoft.Office.Interop.PowerPoint.TextFrame = c.TextFrame
        If tf.HasText <> MsoTriState.msoFalse Then
          If Not (New TextRangeCleaner(slide.SlideIndex, Me.Presentation)).RecoverLorvilinHyperlinks(tf.TextRange, l.Item2) Then
            errors.Add(New TableHyperlinkRecoveryError(tbl, l))

          End If
        End If
      Next
    End If

    Return errors
  End Function

  ''' <summary>
  ''' Empty input gives Nothing. Otherwise HideTextExports namespace text is rewritten to
  ''' ExportPrintMode, so XML naming the types under either namespace parses the same way. Parse
  ''' errors propagate to the caller.
  ''' </summary>
  Private Shared Function DeserializeTableTuples(xml As String) As List(Of ExportPrintMode.SerializableTableTuple)
    If String.IsNullOrEmpty(xml) Then
      Return Nothing
    End If
    Dim xml2 As String = xml.Replace("LorviLin.Engine.ImportExcel.HideTextExports", "LorviLin.Engine.ImportExcel.ExportPrintMode")
    Dim ret As List(Of ExportPrintMode.SerializableTableTuple) = Tools.Serialization.SerializationHelper.FromXml(Of List(Of ExportPrintMode.SerializableTableTuple))(xml2)
    Return ret
  End Function

  <DebuggerNonUserCode>
  Private Shared Function TryGetCellShape(table As Microsoft.Office.Interop.PowerPoint.Table, link As ExportPrintMode.SerializableTableTuple) As Microsoft.Office.Interop.PowerPoint.Shape
    Dim c As Microsoft.Office.Interop.PowerPoint.Shape
    Try
      c = table.Cell(link.Item1.Row, link.Item1.Column).Shape
    Catch
      c = Nothing
    End Try
    Return c
  End Function

  ''' <summary>
  ''' Visits every cell starting at (1,1) and moving across each row; a 2 by 3 table takes six
  ''' visits and ends at (2,3).
  ''' </summary>
  Friend Overrides Sub RemoveLorvilinHyperlinks()
    Dim tbl As Microsoft.Office.Interop.PowerPoint.Table = Me.ParentShape.Table
    For i As Integer = 1 To tbl.Rows.Count
      For j As Integer = 1 To tbl.Columns.Count
        Dim c As Microsoft.Office.Interop.PowerPoint.Cell = tbl.Cell(i, j)
        ' Must be set before the call, because the backup step reads _currentLocation instead of
        ' taking the position as arguments.
        Me._currentLocation.Row = i
        Me._currentLocation.Column = j
        RemoveLorvilinHyperlinksInShape(c.Shape, Me.SlideIndex)
      Next
    Next
  End Sub

  Private Sub RemoveLorvilinHyperlinksInShape(shape As Microsoft.Office.Interop.PowerPoint.Shape, sliIndex As Integer)
    If shape.HasTextFrame = MsoTriState.msoFalse Then
      Return
    End If
    Dim tf As Microsoft.Office.Interop.PowerPoint.TextFrame = shape.TextFrame
    If tf.HasText = MsoTriState.msoFalse Then
      Return
    End If

    Dim backup As LorviLin.Engine.ImportExcel.ExportPrintMode.HyperlinksBackup = (New TextRangeCleaner(sliIndex, Me.Presentation)).BackupLinks(tf.TextRange)

    If backup IsNot Nothing Then
      Dim links As List(Of ExportPrintMode.SerializableTableTuple) = Nothing
      ' The stored list is reread and rewritten for each backed-up cell, so entries already on the
      ' shape stay and new ones follow them. Cells (1,2) then (3,1) add two entries in that order.
      If ContainsHyperlinksBackup(Me.ParentShape) Then
        links = DeserializeTableTuples(Me.ParentShape.Tags(Tag))
      End If
      If links Is Nothing Then
        links = New List(Of ExportPrintMode.SerializableTableTuple)()
      End If
      links.Add(New ExportPrintMode.SerializableTableTuple(Me._currentLocation, backup))
      Dim xml As String = Tools.Serialization.SerializationHelper.ToXml(Of List(Of ExportPrintMode.SerializableTableTuple))(links)

      Me.ParentShape.Tags.Add(Tag, xml)
    End If

  End Sub

End Class
End Namespace
