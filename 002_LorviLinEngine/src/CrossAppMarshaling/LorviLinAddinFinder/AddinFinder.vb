Imports System.Runtime.InteropServices
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Interfaces
Imports LorviLin.Engine.Tools
Imports Application = Microsoft.Office.Interop.Excel.Application

Namespace CrossAppMarshaling.LorviLinAddinFinder

	''' <summary>
	''' Checks if LorviLin Addin is running and able to communicate
	''' </summary>
	''' <remarks>Needed for cross presentation tasks</remarks>
	Public Class AddinFinder
		Implements IAddinFinder

		''' <summary>
		''' Returns the Excel wrapper having access of LorviLin Excel Addin exposed functions
		''' </summary>
		''' <param name="application">Excel Application Interop object</param>
		Public Function GetExcelAddinWrapper(application As Application) As IExcelMethods Implements IAddinFinder.GetExcelAddinWrapper
			' This throws ErrorMessageException before any COM add-in lookup if Excel cannot take
			' calls. Only the Excel path is checked this way.
			CheckExcelApplicationAvailable(application)
			'Get Com addin LorviLin Excel Addin exposed methods 
			Dim addinObject = GetAddinObjectOrNothing(application, "Excel", "Jalbera.LorviLin.Excel")
			' A wrapper is always returned, even when addinObject is Nothing, so this method never
			' returns Nothing.
			Return New ExcelAddinWrapper(addinObject)
		End Function

		''' <summary>
		''' Returns the PowerPoint wrapper having access of LorviLin PowerPoint Addin exposed functions
		''' </summary>
		''' <param name="application">PowerPoint Application Interop object</param>
		Public Function GetPowerPointAddinWrapper(application As Microsoft.Office.Interop.PowerPoint.Application) As IPptMethods Implements IAddinFinder.GetPowerPointAddinWrapper
			'Get Com addin LorviLin PowerPoint Addin exposed methods 
			Dim addinObject = GetAddinObjectOrNothing(application, "PowerPoint", "Jalbera.LorviLin.PowerPoint")
			Return New PowerPointAddinWrapper(addinObject)
		End Function

		''' <summary>
		''' Returns the Word wrapper having access of LorviLin Word Addin exposed functions
		''' </summary>
		''' <param name="application">Word Application Interop object</param>
		Public Function GetWordAddinWrapper(application As Microsoft.Office.Interop.Word.Application) As IWordMethods Implements IAddinFinder.GetWordAddinWrapper
			'Get Com addin LorviLin Word Addin exposed methods 
			Dim addinObject = GetAddinObjectOrNothing(application, "Word", "Jalbera.LorviLin.Word")
			Return New WordAddinWrapper(addinObject)
		End Function


		''' <summary>
		''' This logs and returns Nothing on any failure. It never throws, because every exception
		''' is caught below.
		''' </summary>
		Private Function GetAddinObjectOrNothing(application As Object, applicationName As String, addinProgId As String) As Object
			Dim comAddins As Object = Nothing
			Dim comAddin As Object = Nothing


			Dim rpcRetryWrapper = New RpcRetryWrapper()

			Try
				'Get the Com addin exposed methods 
				comAddins = rpcRetryWrapper.RetryFunction(Function() application.COMAddIns, True)
				' A ProgID that is not installed makes Item throw. The catch logs that case as
				' "not found".
				comAddin = rpcRetryWrapper.RetryFunction(Function() comAddins.Item(addinProgId), True)

				Log.Info($"{applicationName} Addin found, trying to connect...")
				' An add-in that is present but not connected gives Nothing. Its exposed object is
				' never requested.
				Dim notConnected = rpcRetryWrapper.RetryFunction(Function() Not DirectCast(comAddin.Connect, Boolean), True)
				If notConnected Then
					Log.Error($"{applicationName} Addin found, but couldn't connect. Not using exposed methods.")
					Return Nothing
				End If

				' This is the object the add-in itself exposes. It is Nothing if the add-in never
				' set it.
				Dim addinObject As Object = rpcRetryWrapper.RetryFunction(Function() comAddin.Object, True)

				If addinObject Is Nothing Then
					Log.Error($"{applicationName} Addin found, could connect, but addinObject is null. Not using exposed methods.")
					Return Nothing
				Else
					Log.Info($"{applicationName} Addin found, connection successful")
					Return addinObject
				End If

			Catch ex As Exception
				Log.Error($"{applicationName} Addin not found. Not using exposed methods.", ex)
				Return Nothing

			Finally
				' Only the collection is released here. The addinObject is returned to the
				' wrapper, and releasing it would cut the wrapper off from the add-in.
				If comAddins IsNot Nothing Then
					Marshal.ReleaseComObject(comAddins)
				End If
			End Try
		End Function


		''' <summary>
		''' Toggling ScreenUpdating and then restoring it checks that Excel accepts a property
		''' write. The setting ends where it started, and any failure is reported as unavailable.
		''' </summary>
		Private Shared Sub CheckExcelApplicationAvailable(excelApp As Application)
			Try
				Dim state = excelApp.ScreenUpdating
				excelApp.ScreenUpdating = Not state
				excelApp.ScreenUpdating = state
			Catch
				Throw New ErrorMessageException(Messages.Instance.ExcelWordPptLink.WrongExcelSelection.ExcelAppUnavailable)
			End Try

			' Excel is also refused when ExcelIsInEditMode reports True, even though the write
			' test above succeeded. The same message is used.
			If ToolsExcel.ApplicationState.ExcelIsInEditMode(excelApp, False) Then
				Throw New ErrorMessageException(Messages.Instance.ExcelWordPptLink.WrongExcelSelection.ExcelAppUnavailable)
			End If
		End Sub

	End Class

End Namespace
