Imports LorviLin.Common.Enums

Namespace PowerBi.Model
	''' <summary>
    ''' When visual requests a token from TypeScript through C#,
    ''' pass this parameter instead of directly passing scopes.
    ''' </summary>
    ''' <remarks>
    ''' Transfer TokenOptions, unchanged, from TypeScript (JavaScriptActionTypes.GET_TOKEN).
    ''' </remarks>
	Public Class TokenRequestParams
		''' <summary>
		''' Neither property has a default, so both are Nothing unless set.
		''' </summary>
		Public Property Scopes() As String()
        Public Property Options() As TokenOptions
    End Class

End Namespace
