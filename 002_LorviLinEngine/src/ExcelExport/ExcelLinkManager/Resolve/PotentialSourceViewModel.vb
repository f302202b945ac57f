' View model for one candidate source offered while resolving Excel links, wrapping one or more
' link and import-source pairs as a single row. Display values come from the first pair: SheetName
' and SourceName become Nothing unless every pair agrees, Type falls back to Range when pairs
' differ, and the date shown is the latest export. Selection and hover commands feed
' ShouldShowWarning, which shows only for outdated sources. Opening the source finds the workbook
' by name in the Excel application, activates it and its sheet, and on any failure warns the user
' and marks the row invalid.
Imports System.IO
Imports System.Windows.Input
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.ExcelToolbox.Helpers
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Information
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelExport.ExcelLinkManager.Resolve
	Public Class PotentialSourceViewModel
		Inherits NotifyPropertyChangedBase

		Public ReadOnly Property LinkWithImportSources As IReadOnlyCollection(Of LinkWithImportSource)

		''' <summary>
		''' The array is kept as given; nearly every summary property calls First() or Max() on it,
		''' so an empty argument list makes them throw.
		''' </summary>
		Public Sub New(ParamArray values() As LinkWithImportSource)
			_LinkWithImportSources = values
		End Sub


		Private _isValid As Boolean = True

		Public Property IsValid As Boolean
			Get
				Return _isValid
			End Get
			Private Set(value As Boolean)
				If _isValid = value Then Return
				_isValid = value
				NotifyPropertyChanged(NameOf(IsValid))
			End Set
		End Property

		Public ReadOnly Property WorbookName As String
			Get
				Return FirstImportSource.Wb.Name
			End Get
		End Property

		Public ReadOnly Property WorbookPath As String
			Get
				Return IO.Path.Combine(FirstImportSource.Wb.Path, FirstImportSource.Wb.FullName)
			End Get
		End Property

		Public ReadOnly Property SheetName As String
			Get
				Dim firstSheetName = FirstImportSource.SheetName
				' For pairs on sheets "Data" and "Data" this returns "Data"; for "Data" and "Sum"
				' it returns Nothing, which OpenSourceWorkbook then passes to GetSheetByName.
				Return If(_LinkWithImportSources.All(
				 Function(importSourceByLink) importSourceByLink.ImportSource.SheetName = firstSheetName),
				 firstSheetName,
				 Nothing)
			End Get
		End Property

		Public ReadOnly Property SourceName As String
			Get
				Dim firstSourceName = FirstImportSource.Name
				Return If(_LinkWithImportSources.All(
				 Function(importSourceByLink) importSourceByLink.ImportSource.Name = firstSourceName),
				   firstSourceName,
				   Nothing)
			End Get
		End Property

		Public ReadOnly Property Type As ExportTypes
			Get
				Dim exportType = FirstImportSource.SourceType
				' Mixed source types are reported as Range rather than Nothing, since ExportTypes
				' is a value type.
				Return If(_LinkWithImportSources.All(
						  Function(importSourceByLink) importSourceByLink.ImportSource.SourceType = exportType),
						  exportType,
						  ExportTypes.Range)
			End Get
		End Property
		Public ReadOnly Property LastUpdateDate As String
			Get
				' Each export time is converted to local time before taking the maximum, so the
				' latest export of any pair is shown in the dotted date format.
				Return _LinkWithImportSources.Select(
				  Function(linkWithImportSource) linkWithImportSource.ImportSource.LastExportTime.ToLocalTime()
				  ).Max().ToString(UiMessages.DateTimeMessages.DottedDateTimeFormat)
			End Get
		End Property
		Public ReadOnly Property IsOutdated As Boolean
			Get
				Dim linkWithImportSource = _LinkWithImportSources.First()
				' Only the first pair is checked: the source counts as outdated when its last
				' export is earlier than the export date stored in the link.
				Return linkWithImportSource.ImportSource.LastExportTime < ExportID.GetTimeFromString(linkWithImportSource.Link.LorviLinLink.StoredSourceInformation.Id.StrLastExportDate)
			End Get
		End Property

		Private _selected As Boolean

		Public Property Selected As Boolean
			Get
				Return _selected
			End Get
			Set(value As Boolean)
				If _selected = value Then Return
				_selected = value
				' ShouldShowWarning depends on Selected, so both notifications are raised
				' together.
				NotifyPropertiesChanged(NameOf(Selected), NameOf(ShouldShowWarning))
			End Set
		End Property

		Private _isHovered As Boolean

		Public Property IsHovered As Boolean
			Get
				Return _isHovered
			End Get
			Private Set(value As Boolean)
				If _isHovered = value Then Return
				_isHovered = value
				NotifyPropertyChanged(NameOf(IsHovered))
			End Set
		End Property
		Public ReadOnly Property ToggleSelectionCommand As ICommand = New ActionCommand(
		  Sub() Selected = Not Selected,
		  True,
		  "selection toggle"
		)
		Public ReadOnly Property MouseEnterCommand As ICommand = New ActionCommand(
			Sub()
				IsHovered = True
			End Sub,
			True,
			"Excel Link Manager - Resolve: Mouse Enter"
	  )

		Public ReadOnly Property MouseLeaveCommand As ICommand = New ActionCommand(
			Sub()
				IsHovered = False
				' Leaving also clears the long-hover flag, so the warning stays visible only while
				' the row is selected.
				IsHoveredForALongTime = False
			End Sub,
			True,
			"Excel Link Manager - Resolve: Mouse Leave"
	  )

		Public ReadOnly Property OpenSourceWorkbookCommand As ICommand = New ActionCommand(AddressOf OpenSourceWorkbook,
		  True,
		  "Excel Link Manager - Open source workbook"
	  )

		Public ReadOnly Property SetHoveredForALongTimeCommand As ICommand = New ActionCommand(
			Sub()
				IsHoveredForALongTime = True
			End Sub,
			True,
			"Excel Link Manager - Is hovered for a long time"
	  )

		Public ReadOnly Property ShouldShowWarning As Boolean
			Get
				Return IsOutdated AndAlso (Selected OrElse IsHoveredForALongTime)
			End Get
		End Property

		Private _isHoveredForALongTime As Boolean

		Private Property IsHoveredForALongTime As Boolean
			Get
				Return _isHoveredForALongTime
			End Get
			Set(value As Boolean)
				If _isHoveredForALongTime = value Then Return
				_isHoveredForALongTime = value
				' The property is private and only feeds ShouldShowWarning, so only that change is
				' announced.
				NotifyPropertyChanged(NameOf(ShouldShowWarning))
			End Set
		End Property

		Private ReadOnly Property FirstImportSource As IImportSource
			Get
				Return _LinkWithImportSources.First().ImportSource
			End Get
		End Property

		Private Sub OpenSourceWorkbook()
			Try
				' The lookup uses the workbook name only, not its path.
				Dim workbook = ExcelHelper.GetApplication().Workbooks.GetByName(Me.WorbookName)
				If workbook Is Nothing Then
					NotifyCantOpenSourceWorkbook()
					Return
				End If
				workbook.Activate()
				workbook.GetSheetByName(Me.SheetName)?.Activate()
				workbook.Application.FocusExcelWindow()
			Catch ex As Exception
				' Any exception is logged and handled the same way as a workbook that is not open.
				Log.Error("ELM : Could not open source workbook", ex)
				NotifyCantOpenSourceWorkbook()
			End Try
		End Sub

		Private Sub NotifyCantOpenSourceWorkbook()
			InformationWindow.DisplayWarningWindow(Messages.Instance.ExcelWordPptLink.SourceFileNotFoundOrOpened, Nothing)
			' The setter is private and nothing here sets it back to True, so the row stays
			' invalid after one failed attempt.
			Me.IsValid = False
		End Sub
	End Class
End Namespace
