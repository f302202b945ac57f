' Gathers the table style actions a user triggers: reading, applying and managing styles by name,
' building styles from the selected table, and inserting a sample table. Style names come either
' from callers or from GetStyleNameFromUser, and TableStylesUpdated is the event for listeners.
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.ShapeInserter
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles

Namespace PowerPoint.ShapeManipulation.TableStyles
Public Interface ITableStyleService
    Function GetTableStyles() As List(Of TableStyle)

    Sub ApplyTableStyle(tableStyle As TableStyle)

    Function InsertSampleTable(tableStyle As TableStyle) As InsertSampleTableResult

    ''' <summary>
    ''' The enum is nested in the interface, so callers write
    ''' ITableStyleService.InsertSampleTableResult; Ok is 0, the default value.
    ''' </summary>
    Enum InsertSampleTableResult
        Ok
        FailedToInsertSampleTable
    End Enum

    Sub Rename(oldName As String, newName As String)

    Sub Delete(name As String)

    Sub ReplaceTableStyleWithSelectedTable(name As String)

    Sub CreateTableStyleFromSelection(name As String)

    Function GetStyleNameFromUser() As String

    Event TableStylesUpdated()
End Interface
End Namespace
