Namespace ImportExcel.Exporter

	Public Enum TextExportType

		''' <summary>
		''' Zero, so an unset TextExportType reads as Undefined rather than Text.
		''' </summary>
		Undefined = 0

		''' <summary> Usual text export </summary>
		Text

		''' <summary>
		''' Image and Table are 2 and 3 by implicit numbering; a member inserted above them changes
		''' their values.
		''' </summary>
		Image

		Table
	End Enum

End Namespace
