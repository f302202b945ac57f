' Data contract with two public string fields: a report id and a page name.
Imports System.Runtime.Serialization

Namespace PowerBi.Model

	<DataContract>
	Public Class GoToSourcePayload
        <DataMember>
		Public ReportId As String
        <DataMember>
		Public PageName As String

	End Class

End Namespace
