' Maps the JSON body of a failed library-access response to a LibraryAccessErrorTypes value by
' reading its Type field.
Imports Newtonsoft.Json
Imports LorviLin.Engine.Tools.Server

Namespace Tools.LibraryAccess
    Class ServerLibraryAccessErrorInterpreter
        Friend Shared Function GetServerErrorType(responseJsonContent As String) As LibraryAccessErrorTypes
            Dim response As ServerRequestResponseContent = JsonConvert.DeserializeObject(Of ServerRequestResponseContent)(responseJsonContent)
            ' Matching ignores case, so "library_access.error.no_admin_found" gives NoAdminFound;
            ' any other Type throws ArgumentException quoting the original text.
            Select Case response.Type.ToUpperInvariant()
                Case "LIBRARY_ACCESS.ERROR.MISMATCHING_LIBRARIES"
                    Return LibraryAccessErrorTypes.MismatchingLibraries
                Case "LIBRARY_ACCESS.ERROR.NO_ADMIN_FOUND"
                    Return LibraryAccessErrorTypes.NoAdminFound
                Case "LIBRARY_ACCESS.ERROR.NO_MAIL_HAS_BEEN_SENT"
                    Return LibraryAccessErrorTypes.NoMailHasBeenSent
                Case Else
                    Throw New ArgumentException($"Library access request unknown error type: {response.Type}")
            End Select
        End Function
    End Class
End Namespace
