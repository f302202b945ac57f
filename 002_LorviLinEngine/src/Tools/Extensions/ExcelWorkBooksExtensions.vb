' Extends the Excel interop Workbooks collection with lookup by name, copying into a List, opening
' with error reporting, and closing all open workbooks. GetByName builds on ToList, which reads
' the collection by index. An open failure is logged and shown to the user, and LorvilinOpen then
' returns Nothing instead of throwing, so callers must check for Nothing.
Imports System.Runtime.CompilerServices
Imports LorviLin.Common
Imports LorviLin.Common.Logging

Namespace Tools.Extensions
	''' <summary>
	''' Extension module for Excel.Workbooks
	''' </summary>
	Friend Module ExcelWorkBooksExtensions
		
		<Extension>
		Friend Function GetByName(workbooks As Microsoft.Office.Interop.Excel.Workbooks, fileName As String) As Microsoft.Office.Interop.Excel.Workbook
			' Returns Nothing when no workbook matches, and throws InvalidOperationException if
			' more than one has that name.
			Return ToList(workbooks).SingleOrDefault(Function(w) w.Name = fileName)
		End Function
		
		''' <summary>
		''' Convert Workbooks to a List
		''' </summary>
		''' <param name="workbooks">Workbooks</param>
		''' <returns>List of Workbooks</returns>
		<Extension>
		Friend Function ToList(workbooks As Microsoft.Office.Interop.Excel.Workbooks) As List(Of Microsoft.Office.Interop.Excel.Workbook)
			Dim frames As New List(Of Microsoft.Office.Interop.Excel.Workbook)
			' Interop collections are 1-based, so the loop runs from 1 to Count; an empty
			' collection gives an empty list.
			For i As Integer = 1 To workbooks.Count
				Dim frame As Microsoft.Office.Interop.Excel.Workbook = workbooks(i)
				frames.Add(frame)
			Next
			Return frames
		End Function
		
		''' <summary>
		''' Open a workbook
		''' </summary>
		''' <param name="workbooks">Workbooks</param>
		''' <returns>Opened workbook</returns>
		<Extension>
		Friend Function LorvilinOpen(workbooks As Microsoft.Office.Interop.Excel.Workbooks, fullname As String) As Microsoft.Office.Interop.Excel.Workbook
			Try
				' Passing Type.Missing for each optional argument leaves Excel's own defaults in
				' place.
				Return workbooks.Open(fullname, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing)
			Catch ex As Exception
				Log.Error($"{NameOf(LorvilinOpen)} : couldn't open the workbook {fullname}", ex)
				UserDialog.ShowMsgBox(Language.Messages.Instance.Excel.CouldNotOpen,
				                      MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Critical Or MsgBoxStyle.Question,
				                      Language.Messages.Instance.Common.TitleActionImpossible)
				Return Nothing
			End Try
		End Function
		
		<System.Runtime.CompilerServices.Extension()>
		Public Sub CloseAll(ByVal workbooks As Microsoft.Office.Interop.Excel.Workbooks)
			If (workbooks Is Nothing) Then
				Return
			End If
			For Each workbook As Microsoft.Office.Interop.Excel.Workbook In workbooks
				' This placeholder stays in use if reading Name fails, so the warning still has a
				' label.
				Dim workbookName As String = "unreadable name"
				Try
					workbookName = workbook.Name
					' A failure on one workbook is only logged as a warning, and the loop goes on
					' with the rest.
					workbook.CloseAndRelease()
				Catch ex As Exception
					LorviLin.Common.Logging.Log.Warning($"Could not close '{workbookName}'", ex)
				End Try
			Next
		End Sub
	End Module
End Namespace
