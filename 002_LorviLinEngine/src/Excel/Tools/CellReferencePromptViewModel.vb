Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Interop
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Excel.Tools

    ''' <summary>
    ''' Asks for one cell as text, such as "B4" or "Data!B4". Once the text names a cell of a
    ''' worksheet of the active workbook, Worksheet holds that sheet and the prompt closes.
    ''' </summary>
    Public Class CellReferencePromptViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _application As Microsoft.Office.Interop.Excel.Application
        Private _cellReference As String = String.Empty

        Public Sub New(message As String, application As Microsoft.Office.Interop.Excel.Application)
            Me.Message = message
            _application = application
            OkCommand = New ActionCommand(AddressOf Confirm, True, "Cell Reference Prompt - OK")
        End Sub

        Public ReadOnly Property Message As String

        Public ReadOnly Property OkCommand As ICommand

        ''' <summary>The chosen worksheet; Nothing until a valid reference is confirmed.</summary>
        Public ReadOnly Property Worksheet As Microsoft.Office.Interop.Excel.Worksheet

        Public Property CellReference As String
            Get
                Return _cellReference
            End Get
            Set(value As String)
                _cellReference = If(value, String.Empty)
                NotifyPropertyChanged(NameOf(CellReference))
            End Set
        End Property

        ''' <summary>Starts the prompt on the given cell, named with its sheet.</summary>
        Public Function WithInitialValueSetTo(cell As Microsoft.Office.Interop.Excel.Range) As CellReferencePromptViewModel
            CellReference = $"'{cell.Worksheet.Name}'!{cell.Address(False, False)}"
            Return Me
        End Function

        Private Sub Confirm(parameter As Object)
            Dim sheet = FindWorksheet(CellReference)
            If sheet Is Nothing Then Return
            _Worksheet = sheet
            NotifyPropertyChanged(NameOf(Worksheet))
            For Each source As PresentationSource In PresentationSource.CurrentSources
                Dim window = TryCast(source.RootVisual, Window)
                If window IsNot Nothing AndAlso window.DataContext Is Me Then window.Close()
            Next
        End Sub

        ''' <summary>
        ''' The sheet the reference names (the active sheet when it names none), provided its cell
        ''' part is one cell of that sheet; Nothing otherwise.
        ''' </summary>
        Private Function FindWorksheet(reference As String) As Microsoft.Office.Interop.Excel.Worksheet
            Dim text = reference.Trim().TrimStart("="c)
            Dim separator = text.LastIndexOf("!"c)
            Dim sheet As Microsoft.Office.Interop.Excel.Worksheet
            If separator < 0 Then
                sheet = TryCast(_application.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
            Else
                Dim sheetName = text.Substring(0, separator).Trim("'"c).Replace("''", "'")
                sheet = _application.ActiveWorkbook?.Worksheets.Cast(Of Microsoft.Office.Interop.Excel.Worksheet)().
                    FirstOrDefault(Function(candidate) String.Equals(candidate.Name, sheetName, StringComparison.OrdinalIgnoreCase))
            End If
            If sheet Is Nothing Then Return Nothing
            Try
                Return If(sheet.Range(text.Substring(separator + 1)).Count = 1, sheet, Nothing)
            Catch
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
