Imports System.ComponentModel
Imports LorviLin.Common.Attributes

Namespace WordToolbox.Template
	''' <summary>
	''' Object describing an AutoDoc question.
	''' </summary>
	<Serializable>
	<SerializedIn("AutoFillOptionSet", Method.CustomXmlParts, "In Word documents custom XML part")>
	Public Class AutoFillOption
		''' <summary>
		''' For serialization
		''' </summary>
		Private Sub New()
			OccurrenceIds = New List(Of String)()
			Choices = New List(Of AutoFillChoice)()
			SelectedChoices = New List(Of AutoFillChoice)()
		End Sub

		''' <summary>
		''' Standard constructor of <see cref="AutoFillOption"/>
		''' </summary>
		Public Sub New(id As String)
			Me.New()
			Me.Id = id
		End Sub

		''' <summary>
		''' ID of the option = BookMark name in the document
		''' </summary>
		Public Property Id As String

		''' <summary>
		''' Name of the Option (regardless of the localization)
		''' </summary>
		Public Property Name As String

		''' <summary>
		''' IDs of all occurrences of the choices into the document
		''' </summary>
		Public Property OccurrenceIds As List(Of String)

		<NonSerialized()>
		Private _type As AutoFillOptionType
		Public Property Type() As AutoFillOptionType
			Get
				Return _type
			End Get
			Set
				_type = Value
				Select Case _type
					Case AutoFillOptionType.Text
						AllowEdition = True
						AllowChoice = False
						AllowMultipleChoices = False

					Case AutoFillOptionType.SingleChoice, AutoFillOptionType.Bool
						AllowEdition = False
						AllowChoice = True
						AllowMultipleChoices = False

					Case Else
						Throw New InvalidEnumArgumentException("_type")
				End Select
			End Set
		End Property

		''' <summary>
		''' The title before the question in Group (localized) field
		''' </summary>
		Public Property Group As String

		''' <summary>
		''' Gets or sets a value indicating whether this instance is excluded 
		''' of the questions list after the first reading. Not used in the questions set.
		''' </summary>
		<Obsolete("serialization only", True)>
		Private Property IsExcluded As Boolean

		''' <summary>
		''' Gets or set a value indicating whether the user can select more than one answer.
		''' </summary>
		Public Property AllowMultipleChoices As Boolean

		''' <summary>
		''' Gets or set a value indicating whether the user can type his own answer.
		''' </summary>
		Public Property AllowEdition As Boolean

		''' <summary>
		''' Gets or set a value indicating whether the user can select a proposed answer.
		''' </summary>
		Public Property AllowChoice As Boolean

		''' <summary>
		''' List of possible choices
		''' </summary>
		Public Property Choices As List(Of AutoFillChoice)

		''' <summary>
		''' Comment1 in previous Autodoc document structure, for compatibility
		''' </summary>
		<Obsolete("serialization only", True)>
		Private Property Comment As Byte()

		''' <summary>
		''' Comment2 for user comments in the questions set (free text)
		''' </summary>
		Public Property Comment2 As String

		''' <summary>
		''' Used to add SIREN search trigger
		''' </summary>
		Public ReadOnly Property Siren As Boolean
			Get
				Return Name = "SIREN"
			End Get
		End Property

		''' <summary>
		''' Gets or sets the selected choices when result answers.
		''' </summary>
		Public Property SelectedChoices As List(Of AutoFillChoice)

		''' <summary>
		''' Used for merging in word
		''' </summary>
		<Obsolete("serialization only", True)>
		Public Property ResidentChoicesLength As Integer

		''' <summary>
		''' Gets or sets a free answer
		''' </summary>
		Public Property CustomText As String

		''' <summary>
		''' Used to store "boolean" answer
		''' </summary>
		Private _selectedBoolean As Boolean? = Nothing
		Public Property SelectedBoolean As Boolean?
			Get
				Return Me._selectedBoolean
			End Get
			Set
				Me._selectedBoolean = Value
			End Set
		End Property

		''' <summary>
		''' Gets a value indicating whether [is completed].
		''' </summary>
		Public ReadOnly Property IsCompleted As Boolean
			Get
				Return Me.CustomText <> String.Empty OrElse Me.SelectedChoices.Any() OrElse Me.Type = AutoFillOptionType.[Bool] AndAlso Me.SelectedBoolean.HasValue
			End Get
		End Property

		''' <summary>
		''' Adds the ID of an occurrence of the option in the document
		''' </summary>
		Public Sub AddOccurrence(id As String)
			OccurrenceIds.Add(id)
		End Sub

		''' <summary>
		''' Adds choice for serialization
		''' </summary>
		Public Sub AddChoice(choiceId As String, choiceName As String)
			Dim newChoice As New AutoFillChoice() With {
				.Id = choiceId,
				.Name = choiceName
			}
			Choices.Add(newChoice)
		End Sub

		''' <summary>
		''' Remove choices, especially when we export the autodoc data to a questions set
		''' The Choice list will be refilled in LorviLin Report or LorviLin client as described
		''' in the questions set during the merging document in Word
		''' </summary>
		Public Sub RemoveChoices()
			Choices.Clear()
		End Sub
	End Class

End Namespace
