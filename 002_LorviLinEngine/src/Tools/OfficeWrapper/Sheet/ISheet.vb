Option Explicit On
Option Strict On
Option Infer Off

Imports Microsoft.Office.Interop
Imports Excel = Microsoft.Office.Interop.Excel

Namespace Tools.OfficeWrapper.Sheet
''' <summary>
''' Represents a worksheet
''' </summary>
Public Interface ISheet

  ''' <summary>
  ''' Underlying sheet object, typed Object rather than an Excel interop type.
  ''' </summary>
  ReadOnly Property [Object]() As Object

  ReadOnly Property ParentWorkbook() As Microsoft.Office.Interop.Excel.Workbook

  ReadOnly Property Index() As Integer

  ReadOnly Property IsProtected() As Boolean

  ''' <summary>
  ''' Lets callers skip a sheet whose underlying object was deleted before touching it.
  ''' </summary>
  ReadOnly Property IsDeleted() As Boolean

  Property Name() As String

  Property Visible() As Microsoft.Office.Interop.Excel.XlSheetVisibility

  ''' <summary>
  ''' Deletes the specified worksheet object.
  ''' </summary>
  Sub Delete()

  ''' <summary>
  ''' Activates unconditionally; prefer SafeActivateIfNeeded or TryActivate when the sheet may be
  ''' current or deleted.
  ''' </summary>
  Sub Activate()

  ''' <summary>
  ''' Avoid Activate if we don't need to, it causes a flash during copy
  ''' </summary>
  Sub SafeActivateIfNeeded()

  ''' <summary>
  ''' Activates without crashing if the sheet was deleted
  ''' </summary>
  Sub TryActivate()
End Interface
End Namespace
