' Wraps an Excel Worksheet behind ISheet, in parallel with the Chart wrapper, so callers handle
' both through one interface. The underlying sheet is a public read-only field, and each property
' is a live COM call. Activation comes in three forms. Activate is the plain call. TryActivate
' swallows all errors. SafeActivateIfNeeded logs errors and does nothing when the sheet is already
' active in its workbook.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions

Namespace Tools.OfficeWrapper.Sheet
    Public Class Worksheet
        Implements ISheet

        Public ReadOnly Sheet As Microsoft.Office.Interop.Excel.Worksheet

        Public Sub New(sheet As Microsoft.Office.Interop.Excel.Worksheet)
            Me.Sheet = sheet
        End Sub

        Private ReadOnly Property ISheet_Object As Object Implements ISheet.Object
            Get
                Return Sheet
            End Get
        End Property

        Public ReadOnly Property ParentWorkbook As Microsoft.Office.Interop.Excel.Workbook Implements ISheet.ParentWorkbook
            Get
                Try
                    ' Any exception, including a failed cast of Parent to Workbook, yields
                    ' Nothing.
                    Dim obj As Object = Sheet.Parent
                    Dim wbk As Microsoft.Office.Interop.Excel.Workbook = CType(obj, Microsoft.Office.Interop.Excel.Workbook)
                    Return wbk
                Catch
                    Return Nothing
                End Try
            End Get
        End Property

        Public ReadOnly Property Index As Integer Implements ISheet.Index
            Get
                Return Sheet.Index
            End Get
        End Property

        Public Property Visible As Microsoft.Office.Interop.Excel.XlSheetVisibility Implements ISheet.Visible
            Get
                Return Sheet.Visible
            End Get
            Set(value As Microsoft.Office.Interop.Excel.XlSheetVisibility)
                Sheet.Visible = value
            End Set
        End Property

        Public ReadOnly Property IsDeleted As Boolean Implements ISheet.IsDeleted
            Get
                ' Reading Name serves as a liveness probe. Any exception means the sheet is
                ' reported as deleted.
                Try
                    Dim tsn As String = Sheet.Name
                    Return False
                Catch
                    Return True
                End Try
            End Get
        End Property

        Public Property Name As String Implements ISheet.Name
            Get
                Return Sheet.Name
            End Get
            Set(value As String)
                Sheet.Name = value
            End Set
        End Property

        Public ReadOnly Property IsProtected As Boolean Implements ISheet.IsProtected
            Get
                ' Unlike Chart, this takes the protection state from the IsProtected member used
                ' on the sheet, not from ProtectContents and ProtectionMode.
                Return Sheet.IsProtected
            End Get
        End Property

        Public Sub Delete() Implements ISheet.Delete
            ' A very hidden sheet is made visible first. Hidden sheets are deleted as they are.
            If Sheet.Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVeryHidden Then Sheet.Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVisible
            Sheet.Delete()
        End Sub

        Public Sub Activate() Implements ISheet.Activate
            Sheet.Activate()
        End Sub

        ''' <summary>
        ''' Returns early when this sheet is, by reference, the engine's Excel ActiveSheet.
        ''' Otherwise it activates the sheet and unminimizes the parent workbook. Any exception is
        ''' silently ignored.
        ''' </summary>
        Private Sub SafeActivate() Implements ISheet.TryActivate
            Try
                Dim currentActiveSheet As Object = Engine.Excel.Application.ActiveSheet
                If Sheet Is currentActiveSheet Then Exit Sub
                Sheet.Activate()
                ParentWorkbook.Unminimize()
            Catch
            End Try
        End Sub

        Public Sub SafeActivateIfNeeded() Implements ISheet.SafeActivateIfNeeded
            Try
                If Sheet Is Nothing Then Return
                ' The Nothing check above keeps Parent from being read on a missing sheet. An
                ' active sheet of an unsupported type makes Wrap throw, and the Catch below logs
                ' it.
                Dim activeSheet = SheetWrapper.Wrap(ParentWorkbook.ActiveSheet)
                ' Compares by name, which is unique within one workbook.
                If Me.Sheet.Name = activeSheet.Name Then
                    Exit Sub
                End If
                ' The workbook is activated before the sheet itself.
                ParentWorkbook.ActivateIfNeeded()
                Me.Sheet.Activate()
            Catch ex As Exception
                Log.Error("Could not activate sheet", ex)
            End Try
        End Sub
    End Class
End Namespace
