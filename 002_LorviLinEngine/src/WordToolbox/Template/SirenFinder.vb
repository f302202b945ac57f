' Validates a nine-digit SIREN, looks it up through the Infogreffe search service, and opens the
' page of the single matching company. The constructor normalises and checks the number, so every
' instance holds a valid SIREN. FindAsync then runs the steps in order: build the search URI,
' fetch and deserialize the JSON, validate that exactly one result came back, build the company
' page URL, and start it. Each failure along this path is raised as a SirenFinderException
' subclass.
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports LorviLin.Common.Network.WebRequest

Namespace WordToolbox.Template
	Public Class SirenFinder
		''' <summary>
		''' The host is passed in, and "{0}" is passed back as the second argument, so the result
		''' keeps a {0} placeholder that GetInfogreffeDataUri later fills with the SIREN.
		''' </summary>
		Private Shared ReadOnly SearchBaseUrl As String = String.Format("{0}services/entreprise/rest/recherche/parPhrase?nbIdRetournes=100&surveillanceVisible=true&miseAuPanierVisible=true&typeProduitMisEnAvant=EXTRAIT&phrase={1}", "http://www.infogreffe.fr/", "{0}")
		''' <summary>
		''' After this first formatting, the arguments leave placeholders {0}-{1}-{2}{3}, which
		''' GetSocietyUrl fills with the SIREN, denomination, file number and chrono.
		''' </summary>
		Private Shared ReadOnly SocietyBaseUrl As String = String.Format("{0}societes/entreprise-societe/{1}-{2}-{3}{4}.html?typeProduitOnglet=EXTRAIT&afficherretour=false", "http://www.infogreffe.fr/", "{0}", "{1}", "{2}", "{3}")
		Private Property Siren As String

		Public Sub New(siren As String)
			If siren Is Nothing Then
				Throw New SirenFinderExceptions.NullSirenException()
			End If

			' Spaces are removed before the checks, so a grouped input such as "123 456 789" is
			' accepted.
			siren = siren.Replace(" ", "")

			If Not Regex.IsMatch(siren, "^\d{9}$") Then
				Throw New SirenFinderExceptions.InvalidSirenFormatException()
			End If

			If Not CheckLuhn(siren) Then
				Throw New SirenFinderExceptions.InvalidSirenLuhnException()
			End If

			Me.Siren = siren
		End Sub

		Private Function CheckLuhn(siren As String) As Boolean
			Dim sum As Integer = 0
			Dim i As Integer = 0
			While i <= 8
				Dim diginit As Integer = Val(siren(i)) * ((i Mod 2) + 1)
				sum += diginit Mod 10
				If diginit >= 10 Then
					sum += 1
				End If
				i += 1
			End While
			Return sum Mod 10 = 0
		End Function

		Private Function GetInfogreffeDataUri() As Uri
			Return New Uri(String.Format(SearchBaseUrl, Siren))
		End Function

		Private Sub CheckInfogreffeDataValid(infogreffeData As InfogreffeData)
			If infogreffeData Is Nothing Then
				Throw New SirenFinderExceptions.InvalidResponseException()
			End If

			Dim response = infogreffeData.entrepRCSStoreResponse

			If response Is Nothing Then
				Throw New SirenFinderExceptions.InvalidResponseException()
			End If

			' Checks run in order: missing payload, then unsuccessful or empty result, then
			' ambiguous result.
			If Not infogreffeData.entrepRCSStoreResponse.success OrElse infogreffeData.entrepRCSStoreResponse.nbTotalResultats < 1 Then
				Throw New SirenFinderExceptions.FailureResponseException()
			End If

			If infogreffeData.entrepRCSStoreResponse.nbTotalResultats > 1 Then
				Throw New SirenFinderExceptions.TooManyResultsException()
			End If
		End Sub

		Private Function GetSocietyUrl(infogreffeData As InfogreffeData) As String
			CheckInfogreffeDataValid(infogreffeData)
			' Single throws unless the items list holds exactly one entry, so it relies on the
			' count check above.
			Dim item = infogreffeData.entrepRCSStoreResponse.items.Single()
			Return String.Format(SocietyBaseUrl, item.siren, item.libelleEntreprise.denomination, item.numeroDossier, item.etablissementChrono)
		End Function

		Private Sub OpenInExplorer(url As String)
			Process.Start(url)
		End Sub

		Public Async Function FindAsync() As Task
			Dim uri = GetInfogreffeDataUri()
			Dim data = Await GetInfogreffeDataAsync(uri)
			Dim url = GetSocietyUrl(data)
			OpenInExplorer(url)
		End Function

		Private Shared Async Function GetInfogreffeDataAsync(uri As Uri) As Task(Of InfogreffeData)
			Dim client = New HttpClientWrapper()
			Dim response = Await client.DoGetRequestAndReadResponseAsync(uri.ToString())
			Dim data As InfogreffeData

			Try
				data = JsonConvert.DeserializeObject(Of InfogreffeData)(response)
			Catch ex As Exception
				' The parse error is kept as the inner exception. A Nothing result is not caught
				' here but is rejected by CheckInfogreffeDataValid.
				Throw New SirenFinderExceptions.InvalidResponseException(ex)
			End Try

			Return data
		End Function
	End Class
End Namespace
