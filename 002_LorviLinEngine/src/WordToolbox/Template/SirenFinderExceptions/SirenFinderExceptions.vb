' Defines the errors SirenFinder raises, one type per way that validation or lookup can fail. The
' abstract base forces every subclass to override Message, and each override returns its text from
' the shared localized message catalog rather than from a constructor argument. Callers can catch
' SirenFinderException to handle all these cases together.
Namespace WordToolbox.Template.SirenFinderExceptions
	Public MustInherit Class SirenFinderException
		Inherits Exception

		''' <summary>
		''' Made abstract so that no subclass can fall back on the base Exception message.
		''' </summary>
		Public MustOverride Overrides ReadOnly Property Message As String

		Public Sub New()
		End Sub

		Public Sub New(ex As Exception)
			' The empty message string is never shown, because Message is always overridden. Only
			' the inner exception matters here.
			MyBase.New("", ex)
		End Sub
	End Class

	Public Class NullSirenException
		Inherits SirenFinderException

		Public Overrides ReadOnly Property Message As String
			Get
				Return Common.Language.Messages.Instance.Word.Template.AutoDoc.SirenFinder.NullSiren
			End Get
		End Property
	End Class

	Public Class InvalidSirenFormatException
		Inherits SirenFinderException

		Public Overrides ReadOnly Property Message As String
			Get
				Return Common.Language.Messages.Instance.Word.Template.AutoDoc.SirenFinder.InvalidSirenFormat
			End Get
		End Property
	End Class

	Public Class InvalidSirenLuhnException
		Inherits SirenFinderException

		Public Overrides ReadOnly Property Message As String
			Get
				Return Common.Language.Messages.Instance.Word.Template.AutoDoc.SirenFinder.InvalidSirenLuhn
			End Get
		End Property
	End Class

	Public Class InvalidResponseException
		Inherits SirenFinderException

		Public Sub New()
		End Sub

		''' <summary>
		''' This is the only subclass that can carry an inner exception, which
		''' GetInfogreffeDataAsync uses to wrap JSON parsing errors.
		''' </summary>
		Public Sub New(ex As Exception)
			MyBase.New(ex)
		End Sub

		Public Overrides ReadOnly Property Message As String
			Get
				Return Common.Language.Messages.Instance.Word.Template.AutoDoc.SirenFinder.InvalidResponse
			End Get
		End Property
	End Class

	Public Class FailureResponseException
		Inherits SirenFinderException

		Public Overrides ReadOnly Property Message As String
			Get
				Return Common.Language.Messages.Instance.Word.Template.AutoDoc.SirenFinder.FailureResponse
			End Get
		End Property
	End Class

	''' <summary>
	''' Raised when the search reports more than one result for the SIREN.
	''' </summary>
	Public Class TooManyResultsException
		Inherits SirenFinderException

		Public Overrides ReadOnly Property Message As String
			Get
				Return Common.Language.Messages.Instance.Word.Template.AutoDoc.SirenFinder.TooManyResultsResponse
			End Get
		End Property
	End Class

End Namespace
