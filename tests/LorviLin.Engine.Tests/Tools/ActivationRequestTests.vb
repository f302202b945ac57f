Imports LorviLin.Engine.Activation
Imports Xunit

Namespace Tools
    ''' <summary>
    ''' A refused activation request: the server's answer says why, in any case; an unknown reason
    ''' is an error.
    ''' </summary>
    Public Class ActivationRequestTests
        <Fact>
        Public Sub TheServerSaysWhyAnActivationRequestWasRefused()
            Assert.Equal(ActivationErrorTypes.NoAdmin, ServerActivationErrorInterpreter.GetServerErrorType("{""Type"":""activation.error.no_admin""}"))
            Assert.Equal(ActivationErrorTypes.CoworkerIsEmpty, ServerActivationErrorInterpreter.GetServerErrorType("{""Type"":""ACTIVATION.ERROR.COWORKER_IS_EMPTY""}"))
            Assert.Throws(Of ArgumentException)(Function() ServerActivationErrorInterpreter.GetServerErrorType("{""Type"":""library_access.error.no_admin_found""}"))
        End Sub
    End Class
End Namespace
